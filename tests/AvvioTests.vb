' Checks the program's start, help, layout and form helpers. One test launches the built assembly
' under mono with a data folder argument and looks for its window by title with xdotool; the
' others drive forms inside SuUi. The help test puts a fake xdg-open first on PATH through
' VisualizzatoreFinto and reads the paths it logged, so pages are checked without a real viewer.
' Layout is checked with Sovrapposti on the register and on each dialog, which is reached through
' nested Quando answers queued before the click that opens it.
Imports Xunit

''' <summary>
''' The start, help, layout and the form helpers of Configurazioni.
''' </summary>
Public Class AvvioTests

    <Fact>
    Public Sub Avvio_ApreIlRegistroSullaCartellaDatiIndicata()
        Dim Cartella As String = NuovaCartellaDati()
        ' The language is switched by replacing the option text in the copied Opzioni.xml, and
        ' that changes the window title searched below.
        IO.File.WriteAllText(IO.Path.Combine(Cartella, "Opzioni.xml"), IO.File.ReadAllText(IO.Path.Combine(Cartella, "Opzioni.xml")).Replace("ITALIANO", "ENGLISH"))
        ' Runs the assembly as its own mono process, with the data folder quoted as its single
        ' argument.
        Dim Programma As Process = Process.Start(New ProcessStartInfo("mono", """" & GetType(Anagrafica).Assembly.Location & """ """ & Cartella & """") With {.UseShellExecute = False})
        Try
            Dim Finestra As String = String.Empty
            ' Polls up to 100 times, 200 ms apart (about 20 seconds), and stops early once the
            ' window shows or the program has quit.
            For i As Integer = 1 To 100
                ' The parentheses are escaped because xdotool matches the name as a regular
                ' expression.
                Dim Cerca As Process = Process.Start(New ProcessStartInfo("xdotool", "search --onlyvisible --name ""Employees file \(Version 1.0\)""") With {.UseShellExecute = False, .RedirectStandardOutput = True})
                Finestra = Cerca.StandardOutput.ReadToEnd.Trim
                Cerca.WaitForExit()
                If Finestra.Length > 0 OrElse Programma.HasExited Then Exit For
                Threading.Thread.Sleep(200)
            Next
            ' Checking HasExited first tells a crash at start apart from a window that never
            ' appeared.
            Assert.False(Programma.HasExited)
            Assert.NotEmpty(Finestra)
        Finally
            ' The program is killed whatever happened, so no window outlives the test.
            If Not Programma.HasExited Then Programma.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub Guida_ApreLaPaginaDellaLinguaDaBarraETastoF1()
        ' The fake viewer is put on PATH before any form opens, so every help launch in this test
        ' is logged.
        Dim Registro As String = VisualizzatoreFinto()
        Dim Cartella As String = NuovaCartellaDati()
        SuUi(Sub()
                 Dim Modulo As Anagrafica = ApriAnagrafica(Cartella)
                 Premi(Modulo, "HELP")
                 ' The language is changed in the saved options, and the register is then reopened
                 ' to pick it up.
                 Modulo.ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ENGLISH"
                 Modulo.ConfigurazioniSoftware.CurrentOptions.Save()
                 Modulo.Close()
                 Dim Inglese As Anagrafica = ApriAnagrafica(Cartella)
                 Assert.Equal("Employees file (Version 1.0)", Inglese.Text)
                 Tasto(Inglese, Keys.F1)
                 ' The dialog is shown alone, with an empty list of configured timetables, to test
                 ' F1 on a dialog as well.
                 Dim Dialogo As New OrariResidui With {.ConfigurazioniSoftware = Inglese.ConfigurazioniSoftware, .OrariConfiguratiInArchivio = New List(Of Configurazioni.OrarioConfigurazioneClass)}
                 Dialogo.Show()
                 Tasto(Dialogo, Keys.F1)
             End Sub)
        ' The viewer runs as a separate process, so its log may lag behind the calls; this waits
        ' for three lines.
        Dim Pagine As String() = Aperti(Registro, 3)
        Assert.Equal(3, Pagine.Length)
        ' The lines follow the calls: HELP in Italian, then F1 in English on the register and on
        ' the dialog.
        Assert.EndsWith("Help" & IO.Path.DirectorySeparatorChar & "Anagrafica Dipendenti.html", Pagine(0))
        Assert.EndsWith("Help" & IO.Path.DirectorySeparatorChar & "Employees File.html", Pagine(1))
        Assert.EndsWith("Employees File.html", Pagine(2))
        ' Only the first logged path is checked to exist as a file.
        Assert.True(IO.File.Exists(Pagine(0)))
    End Sub

    <Fact>
    Public Sub Disposizione_TestiNellaLinguaESenzaSovrapposizioni()
        Dim Cartella As String = NuovaCartellaDati()
        SuUi(Sub()
                 Dim Modulo As Anagrafica = ApriAnagrafica(Cartella)
                 ' Sovrapposti also walks into MyPanel containers, so the check covers every panel
                 ' of the register.
                 Assert.Empty(Sovrapposti(Modulo))
                 Assert.Equal("Cognome", Leggi(Of Control)(Modulo, "lblCognome").Text)
                 Assert.Equal("Squadra", Leggi(Of Control)(Modulo, "lblSquadra").Text)
                 ' StartsWith is used because the tooltip goes on after the key hint.
                 Assert.StartsWith("Salva (F3)", Leggi(Of ToolBarButton)(Modulo, "tlbBtnSalva").ToolTipText)
                 Assert.Equal("Giorno", Leggi(Of Configurazioni.MyDataGrid)(Modulo, "gridOreStandard").Splits(0).Caption)
                 Assert.Equal("Nota", Leggi(Of Configurazioni.MyDataGridTextColumn)(Modulo, "gridScadenze_colNote").Caption)
                 ' A column starts at the same Left in every row: the date box and the notes box share column 2.
                 Assert.Equal(Leggi(Of Control)(Modulo, "txtDataNascita").Left, Leggi(Of Control)(Modulo, "txtNote").Left)
                 Assert.True(Leggi(Of Control)(Modulo, "txtCognome").Left > Leggi(Of Control)(Modulo, "lblCognome").Right)
                 ' The rows are panels stacked from top to bottom.
                 Assert.True(Leggi(Of Control)(Modulo, "PanelRow2").Top >= Leggi(Of Control)(Modulo, "PanelRow1").Bottom)

                 ' Each dialog opens from its button, laid out.
                 Quando(Of OrariResidui)(Sub(Dialogo)
                                             ' This is queued while OrariResidui is open, so the
                                             ' management dialog that Nuovo opens is checked and
                                             ' closed before Disposto closes the outer one.
                                             Quando(Of OrarioResiduoGestione)(AddressOf Disposto)
                                             Clicca(Dialogo, "Nuovo")
                                             Disposto(Dialogo)
                                         End Sub)
                 Clic(Leggi(Of Button)(Modulo, "btnOreResidui"))
                 Quando(Of CostiRicavi)(Sub(Dialogo)
                                            Quando(Of CostoRicavoGestione)(AddressOf Disposto)
                                            Clicca(Dialogo, "Nuovo")
                                            Disposto(Dialogo)
                                        End Sub)
                 Clic(Leggi(Of Button)(Modulo, "btnOreImporti"))
                 ' An employee is saved first; WORD then opens StampaParametri, which Disposto
                 ' checks and closes.
                 Inserisci(Modulo, "Rossi", "Mario", 0)
                 Quando(Of StampaParametri)(AddressOf Disposto)
                 Premi(Modulo, "WORD")
             End Sub)
    End Sub

    ''' <summary>
    ''' Closing the dialog is what lets the modal call that opened it return.
    ''' </summary>
    Private Sub Disposto(ByVal Dialogo As Form)
        Assert.Empty(Sovrapposti(Dialogo))
        Dialogo.Close()
    End Sub

    <Fact>
    Public Sub AiutiDelModulo_CreanoSalvanoAzzeranoERiempiono()
        Dim Cartella As String = NuovaCartellaDati()
        SuUi(Sub()
                 Dim Modulo As Anagrafica = ApriAnagrafica(Cartella)
                 Dim Cfg As Configurazioni.ConfigurazioniSoftware = Modulo.ConfigurazioniSoftware
                 ' Column types follow the form's controls: code and hiring type are Integer,
                 ' birth date is Date, and qualification is String.
                 Dim Tabella As DataTable = Cfg.CreateTable(Modulo)
                 Assert.Equal(GetType(Integer), Tabella.Columns("Codice").DataType)
                 Assert.Equal(GetType(Date), Tabella.Columns("DataNascita").DataType)
                 Assert.Equal(GetType(Integer), Tabella.Columns("TipoAssunzione").DataType)
                 Assert.Equal(GetType(String), Tabella.Columns("Qualifica").DataType)

                 ' Values are set straight on the controls, without Scrivi, so no key press
                 ' reaches the form.
                 Leggi(Of Control)(Modulo, "txtCognome").Text = "Rossi"
                 Leggi(Of Control)(Modulo, "cmbSquadra").Text = "Alfa"
                 Leggi(Of DateTimePicker)(Modulo, "txtDataNascita").Value = New Date(1980, 5, 17)
                 Leggi(Of ComboBox)(Modulo, "cmbTipoAssunzione").SelectedValue = 1
                 Dim Riga As DataRow = Tabella.Rows.Add()
                 ' SalvataggioDati copies the controls into the row and returns True. The empty
                 ' code box leaves Codice as DBNull, not zero.
                 Assert.True(Cfg.SalvataggioDati(Modulo, Riga))
                 Assert.Equal("Rossi", Riga("Cognome"))
                 Assert.Equal("Alfa", Riga("Squadra"))
                 Assert.Equal(New Date(1980, 5, 17), Riga("DataNascita"))
                 Assert.Equal(1, Riga("TipoAssunzione"))
                 Assert.Equal(DBNull.Value, Riga("Codice"))

                 ' AzzeraForm empties the texts, sets dates to today and puts the combo on its
                 ' first item.
                 Cfg.AzzeraForm(Modulo)
                 Assert.Equal(String.Empty, Leggi(Of Control)(Modulo, "txtCognome").Text)
                 Assert.Equal(Date.Today, Leggi(Of DateTimePicker)(Modulo, "txtDataNascita").Value)
                 Assert.Equal(0, Leggi(Of ComboBox)(Modulo, "cmbTipoAssunzione").SelectedIndex)

                 ' RiempiForm restores the values, and with type 1 it shows the subcontract field
                 ' and hides matricola.
                 Cfg.RiempiForm(Modulo, Riga)
                 Assert.Equal("Rossi", Leggi(Of Control)(Modulo, "txtCognome").Text)
                 Assert.Equal(New Date(1980, 5, 17), Leggi(Of DateTimePicker)(Modulo, "txtDataNascita").Value)
                 Assert.Equal(1, Leggi(Of ComboBox)(Modulo, "cmbTipoAssunzione").SelectedValue)
                 Assert.True(Leggi(Of Control)(Modulo, "txtAutorizzazioneSubAppalto").Visible)
                 Assert.False(Leggi(Of Control)(Modulo, "txtMatricola").Visible)
             End Sub)
    End Sub
End Class
