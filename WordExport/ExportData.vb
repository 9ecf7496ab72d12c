Imports System.IO.Compression
Imports System.Text.RegularExpressions

''' <summary>
''' The Word templates the program can fill.
''' </summary>
Public Enum constExportTemplate
    Dipendenti_Tesserino
End Enum

''' <summary>
''' The format of the files written: the filled template converted to PDF, or the filled .docx.
''' </summary>
Public Enum constExportFormat
    Pdf
    Docx
End Enum

''' <summary>
''' Fills the Word template once per employee of IDs, in that order, and writes one file per
''' employee, named Cognome_Nome_Codice, into SavingPath (created when missing). The dialog runs
''' the export as soon as it shows, with a progress bar and the list of the files made.
''' A placeholder is the name of an archive column between guillemets, «Cognome». Placeholders are
''' replaced in the text of word/document.xml and of the headers and footers; a placeholder Word
''' has split over several runs still works, its value going into the first run. Unknown names stay
''' as they are.
''' LibreOffice (soffice, headless, with a private profile) converts to PDF in Word's place.
''' </summary>
Public Class ExportData
    Inherits Configurazioni.MyForm

    Public Property ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware
    Public Property ExportTemplate As constExportTemplate = constExportTemplate.Dipendenti_Tesserino
    Public Property ExportFormat As constExportFormat = constExportFormat.Pdf
    ''' <summary>
    ''' Codes of the employees to export, in order.
    ''' </summary>
    Public Property IDs As New List(Of Integer)
    ''' <summary>
    ''' Folder of the files made, ending with a separator.
    ''' </summary>
    Public Property SavingPath As String

    Private ReadOnly FunzioniFiles As New FunzioniComuni.GestioneFiles
    Private ReadOnly lblFile As New Configurazioni.MyLabel(1)
    Private ReadOnly pbAvanzamento As New ProgressBar
    Private ReadOnly lstFile As New ListBox
    Private ReadOnly btnChiudi As New Configurazioni.MyButton(1)
    Private InCorso As Boolean

    ''' <summary>
    ''' A placeholder: «, the name (letters, digits, _) with any markup Word put inside, ».
    ''' </summary>
    Private Shared ReadOnly Segnaposto As New Regex("\u00AB((?:<[^>]*>|\w)+)\u00BB")

    Private Sub Form_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ConfigurazioniSoftware.DefinizioneObjStd(Me, "")
        Text = ConfigurazioniSoftware.DescrizioniInLingua(864)
        Dim FattoreX As Double = ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        Dim FattoreY As Double = ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo

        lblFile.IndiceDescrizione = 865
        btnChiudi.IndiceDescrizione = 867
        btnChiudi.Enabled = False
        AddHandler btnChiudi.Click, Sub() Close()
        Controls.AddRange({lblFile, pbAvanzamento, lstFile, btnChiudi})
        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        lblFile.Location = New Point(10 * FattoreX, 10 * FattoreY)
        pbAvanzamento.SetBounds(lblFile.Left, lblFile.Bottom + 8 * FattoreY, 500 * FattoreX, 20 * FattoreY)
        lstFile.SetBounds(lblFile.Left, pbAvanzamento.Bottom + 8 * FattoreY, pbAvanzamento.Width, 250 * FattoreY)
        lstFile.HorizontalScrollbar = True
        btnChiudi.Location = New Point(lstFile.Right - btnChiudi.Width, lstFile.Bottom + 10 * FattoreY)
        ClientSize = New Size(lstFile.Right + 10 * FattoreX, btnChiudi.Bottom + 10 * FattoreY)
        CancelButton = btnChiudi
    End Sub

    Private Sub Form_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        InCorso = True
        Cursor = Cursors.WaitCursor
        Try
            Esporta()
        Finally
            InCorso = False
            Cursor = Cursors.Default
            btnChiudi.Enabled = True
            btnChiudi.Focus()
        End Try
    End Sub

    ''' <summary>
    ''' The dialog cannot be closed while the export runs.
    ''' </summary>
    Private Sub Form_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        e.Cancel = InCorso
    End Sub

    ''' <summary>
    ''' Writes one file per employee into SavingPath and lists it; a missing template, a missing
    ''' LibreOffice or a failed conversion is listed instead.
    ''' </summary>
    Private Sub Esporta()
        Dim Modello As String = ConfigurazioniSoftware.PercorsoFilesDoc & ConfigurazioniSoftware.CurrentOptions.DipendentiTesserino_Template
        If Not FunzioniFiles.File.TestaEsistenza(Modello) Then
            lstFile.Items.Add(ConfigurazioniSoftware.DescrizioniInLingua(890) & " " & Modello)
            Return
        End If
        Dim Soffice As String = String.Empty
        If ExportFormat = constExportFormat.Pdf Then
            Soffice = TrovaSoffice()
            If Soffice = String.Empty Then
                lstFile.Items.Add(ConfigurazioniSoftware.DescrizioniInLingua(891))
                Return
            End If
        End If

        ' The caller's folder may end with "\" on any system.
        Dim Cartella As String = SavingPath.Replace("\"c, IO.Path.DirectorySeparatorChar).Replace("/"c, IO.Path.DirectorySeparatorChar).TrimEnd(IO.Path.DirectorySeparatorChar) & IO.Path.DirectorySeparatorChar
        IO.Directory.CreateDirectory(Cartella)
        lblFile.Text = ConfigurazioniSoftware.DescrizioniInLingua(865) & ": " & Cartella

        Dim Temp As String = IO.Path.Combine(IO.Path.GetTempPath, "WordExport_" & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(Temp)
        Dim GestioneDipendenti As New Configurazioni.Dipendenti With {.ConfigurazioniSoftware = ConfigurazioniSoftware}
        pbAvanzamento.Maximum = Math.Max(IDs.Count, 1)
        Try
            For Each Codice As Integer In IDs
                Dim Riga As DataRow = GestioneDipendenti.GetDipendenteRow(Codice)
                If Riga IsNot Nothing Then
                    Dim Nome As String = FunzioniFiles.File.GetValidName(Valore(Riga, "Cognome") & "_" & Valore(Riga, "Nome") & "_" & Codice)
                    Dim Prodotto As String = IO.Path.Combine(Temp, Codice & ".docx")
                    IO.File.Copy(Modello, Prodotto, True)
                    RiempiModello(Prodotto, Riga)
                    If ExportFormat = constExportFormat.Pdf Then Prodotto = ConvertiPdf(Soffice, Prodotto, Temp)
                    If Prodotto = String.Empty Then
                        lstFile.Items.Add(ConfigurazioniSoftware.DescrizioniInLingua(892) & " " & Nome)
                    Else
                        Dim Destinazione As String = Cartella & Nome & IO.Path.GetExtension(Prodotto)
                        If IO.File.Exists(Destinazione) Then IO.File.Delete(Destinazione)
                        IO.File.Move(Prodotto, Destinazione)
                        lstFile.Items.Add(IO.Path.GetFileName(Destinazione))
                    End If
                End If
                pbAvanzamento.Value = Math.Min(pbAvanzamento.Value + 1, pbAvanzamento.Maximum)
                Application.DoEvents()
            Next
        Finally
            Try
                IO.Directory.Delete(Temp, True)
            Catch ex As Exception
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Text of a field of the employee: dates as short dates, Nothing for a name that is not a
    ''' column.
    ''' </summary>
    Private Function Valore(ByVal Riga As DataRow, ByVal Campo As String) As String
        If Not Riga.Table.Columns.Contains(Campo) Then Return Nothing
        If Riga.IsNull(Campo) Then Return String.Empty
        If TypeOf Riga(Campo) Is Date Then Return CDate(Riga(Campo)).ToShortDateString
        Return Riga(Campo).ToString
    End Function

    ''' <summary>
    ''' Replaces the placeholders of the .docx in place with the employee's values, XML-escaped, a
    ''' line break in a value becoming a Word line break. The markup inside a split placeholder is
    ''' kept after the value, so the XML stays well formed.
    ''' </summary>
    Private Sub RiempiModello(ByVal Docx As String, ByVal Riga As DataRow)
        Using Archivio As ZipArchive = ZipFile.Open(Docx, ZipArchiveMode.Update)
            For Each Voce As ZipArchiveEntry In Archivio.Entries.ToList
                If Not Regex.IsMatch(Voce.FullName, "^word/(document|header\d*|footer\d*)\.xml$") Then Continue For
                Dim Xml As String
                Using Lettore As New IO.StreamReader(Voce.Open, System.Text.Encoding.UTF8)
                    Xml = Lettore.ReadToEnd
                End Using
                Xml = Segnaposto.Replace(Xml, Function(m As Match)
                                                  Dim Marcatori As String = String.Concat(Regex.Matches(m.Groups(1).Value, "<[^>]*>").Cast(Of Match).Select(Function(t) t.Value))
                                                  Dim Testo As String = Valore(Riga, Regex.Replace(m.Groups(1).Value, "<[^>]*>", String.Empty))
                                                  If Testo Is Nothing Then Return m.Value
                                                  Testo = System.Security.SecurityElement.Escape(Testo).Replace(vbCrLf, vbLf).Replace(vbCr, vbLf)
                                                  Return Testo.Replace(vbLf, "</w:t><w:br/><w:t xml:space=""preserve"">") & Marcatori
                                              End Function)
                Using Scrittore As IO.Stream = Voce.Open
                    Scrittore.SetLength(0)
                    Dim Dati() As Byte = New System.Text.UTF8Encoding(False).GetBytes(Xml)
                    Scrittore.Write(Dati, 0, Dati.Length)
                End Using
            Next
        End Using
    End Sub

    ''' <summary>
    ''' LibreOffice's soffice: on the PATH, else where the Debian package puts it; empty when not
    ''' found.
    ''' </summary>
    Private Shared Function TrovaSoffice() As String
        Dim Percorsi As New List(Of String)
        For Each Cartella As String In If(Environment.GetEnvironmentVariable("PATH"), String.Empty).Split(IO.Path.PathSeparator)
            If Cartella <> String.Empty Then Percorsi.Add(IO.Path.Combine(Cartella, "soffice"))
        Next
        Percorsi.AddRange({"/usr/bin/soffice", "/usr/lib/libreoffice/program/soffice"})
        Return If(Percorsi.FirstOrDefault(Function(p) IO.File.Exists(p)), String.Empty)
    End Function

    ''' <summary>
    ''' Converts the .docx to a PDF beside it, with a LibreOffice profile of its own in that folder,
    ''' so the conversion neither meets a LibreOffice already open nor another export. Returns the
    ''' PDF, or empty when LibreOffice made none within two minutes.
    ''' </summary>
    Private Shared Function ConvertiPdf(ByVal Soffice As String, ByVal Docx As String, ByVal Cartella As String) As String
        Dim Profilo As String = New Uri(IO.Path.Combine(Cartella, "profilo")).AbsoluteUri
        Dim Avvio As New ProcessStartInfo(Soffice, "-env:UserInstallation=" & Profilo & " --headless --convert-to pdf --outdir """ & Cartella & """ """ & Docx & """") With {
            .UseShellExecute = False,
            .CreateNoWindow = True
        }
        Using Processo As Process = Process.Start(Avvio)
            Dim Limite As Date = Now.AddMinutes(2)
            Do Until Processo.WaitForExit(100)
                Application.DoEvents()
                If Now > Limite Then
                    Processo.Kill()
                    Exit Do
                End If
            Loop
        End Using
        Dim Pdf As String = IO.Path.ChangeExtension(Docx, ".pdf")
        Return If(IO.File.Exists(Pdf), Pdf, String.Empty)
    End Function

End Class
