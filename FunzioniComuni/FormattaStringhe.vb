''' <summary>
''' String helpers shared by the program's forms.
''' </summary>
Public Class FormattaStringhe

    ''' <summary>
    ''' The last n characters of the text, or the whole text when it is shorter.
    ''' </summary>
    Public Function Stringa_Destra(ByVal Testo As String, ByVal n As Integer) As String
        Return Microsoft.VisualBasic.Right(Testo, n)
    End Function
End Class
