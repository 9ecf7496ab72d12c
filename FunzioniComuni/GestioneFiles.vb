''' <summary>
''' File helpers shared by the program's forms, reached through the File member.
''' </summary>
Public Class GestioneFiles

    Public ReadOnly Property File As New FunzioniFile

    Public Class FunzioniFile

        ''' <summary>
        ''' True when a file of that path exists; an empty path is never found.
        ''' </summary>
        Public Function TestaEsistenza(ByVal Percorso As String) As Boolean
            Return Not String.IsNullOrEmpty(Percorso) AndAlso IO.File.Exists(Percorso)
        End Function

        ''' <summary>
        ''' The text made safe as a file name: characters a file system rejects, and path
        ''' separators of any platform, become "_", and the ends are trimmed.
        ''' </summary>
        Public Function GetValidName(ByVal Testo As String) As String
            Dim Nome As New Text.StringBuilder
            For Each c As Char In Testo.Trim
                If Array.IndexOf(IO.Path.GetInvalidFileNameChars, c) >= 0 OrElse "\/:*?""<>|".Contains(c) Then Nome.Append("_"c) Else Nome.Append(c)
            Next
            Return Nome.ToString
        End Function
    End Class
End Class
