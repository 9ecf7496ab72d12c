''' <summary>
''' Start of the program: the settings are built on the data folder (the first argument, else Dati
''' beside the exe) and the employee register runs with them.
''' </summary>
Module Programma
    Sub Main(ByVal Argomenti As String())
        Application.EnableVisualStyles()
        Dim Cartella As String = If(Argomenti.Length > 0, Argomenti(0), IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Dati"))
        Application.Run(New Anagrafica With {.ConfigurazioniSoftware = New Configurazioni.ConfigurazioniSoftware(Cartella)})
    End Sub
End Module
