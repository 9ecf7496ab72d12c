Imports System.Drawing.Printing

''' <summary>
''' Prints one sheet per row of dtDetails with the fields of CampiReport: headings, the image
''' (file name in PathImages) at the top right, and "label: value" lines. Video shows the preview
''' with print, page and close buttons; StampaDiretta prints on the default printer as the form
''' loads and closes it, so ShowDialog returns at once. Every property is set before ShowDialog.
''' </summary>
Public Class ReportConfig_New
    Inherits Configurazioni.MyForm

    Public Enum valTipoDiStampa
        Video
        StampaDiretta
    End Enum

    Public Property ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware
    Public Property ReportName As String = String.Empty
    Public Property CampiReport As New List(Of clsCampoReport)
    ''' <summary>
    ''' Folder of the image files, ending with a separator.
    ''' </summary>
    Public Property PathImages As String = String.Empty
    Public Property dtDetails As DataTable
    Public Property TipoDiStampa As valTipoDiStampa = valTipoDiStampa.Video

    Private WithEvents ppcAnteprima As New PrintPreviewControl
    Private WithEvents btnStampa As New Configurazioni.MyButton(1)
    Private WithEvents btnPrecedente As New Configurazioni.MyButton(1)
    Private WithEvents btnSuccessivo As New Configurazioni.MyButton(1)
    Private WithEvents btnChiudi As New Configurazioni.MyButton(1)
    Private ReadOnly lblPagina As New Configurazioni.MyLabel(1)

    ''' <summary>
    ''' Index in dtDetails of the row the next PrintPage draws.
    ''' </summary>
    Private RigaCorrente As Integer

    Private Sub Form_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Call ConfigurazioniSoftware.DefinizioneObjStd(Me, "")
        Text = ConfigurazioniSoftware.DescrizioniInLingua(48) & " - " & ReportName

        If TipoDiStampa = valTipoDiStampa.StampaDiretta Then
            ' Nothing that recreates the handle here (ShowInTaskbar, Opacity): Mono then raises
            ' Load again and the sheets print twice.
            Stampa()
            Close()
            Exit Sub
        End If

        Size = New Size(CInt(Screen.PrimaryScreen.WorkingArea.Width * 0.7), CInt(Screen.PrimaryScreen.WorkingArea.Height * 0.7))

        ' The toolbar is one row: print, previous, next, page number, close.
        Dim Colonna As Integer = 0
        For Each Oggetto As Control In New Control() {btnStampa, btnPrecedente, btnSuccessivo, lblPagina, btnChiudi}
            Colonna += 1
            With DirectCast(Oggetto, Configurazioni.IMyOggetto)
                .PosizioneRiga = 1
                .PosizioneColonna = Colonna
            End With
            Controls.Add(Oggetto)
        Next
        btnStampa.IndiceDescrizione = 49
        btnPrecedente.IndiceDescrizione = 44
        btnSuccessivo.IndiceDescrizione = 45
        btnChiudi.IndiceDescrizione = 867
        AggiornaPagina()

        Call ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me)

        With ppcAnteprima
            .Document = NuovoDocumento()
            .Location = New Point(0, btnStampa.Bottom + btnStampa.Top)
            .Size = New Size(ClientSize.Width, ClientSize.Height - .Top)
            .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            Controls.Add(ppcAnteprima)
            ' One whole page in view: Mono draws a page of PaperSize hundredths of an inch times
            ' Zoom pixels, and AutoZoom would fit two pages.
            With .Document.DefaultPageSettings
                ppcAnteprima.Zoom = (ppcAnteprima.Height - 20) / If(.Landscape, .PaperSize.Width, .PaperSize.Height)
            End With
        End With
    End Sub

    Private Sub Form_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                ConfigurazioniSoftware.Help_Avvia("Anagrafica Dipendenti")
            Else
                ConfigurazioniSoftware.Help_Avvia("Employees File")
            End If
        End If
    End Sub

    Private Sub Form_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        If ppcAnteprima.Document IsNot Nothing Then ppcAnteprima.Document.Dispose()
    End Sub

    ''' <summary>
    ''' One sheet per row; an empty table still gives one blank sheet.
    ''' </summary>
    Private ReadOnly Property NumeroPagine As Integer
        Get
            Return If(dtDetails Is Nothing, 1, Math.Max(1, dtDetails.Rows.Count))
        End Get
    End Property

    ''' <summary>
    ''' A document drawn by Documento_PrintPage. The preview and each print get their own, since
    ''' the preview replaces the PrintController of its document.
    ''' </summary>
    Private Function NuovoDocumento() As PrintDocument
        Dim Documento As New PrintDocument With {.DocumentName = ReportName}
        AddHandler Documento.BeginPrint, Sub() RigaCorrente = 0
        AddHandler Documento.PrintPage, AddressOf Documento_PrintPage
        Return Documento
    End Function

    ''' <summary>
    ''' Prints every sheet on the default printer, without a progress dialog.
    ''' </summary>
    Private Sub Stampa()
        Try
            Using Documento As PrintDocument = NuovoDocumento()
                Documento.PrintController = New StandardPrintController
                Documento.Print()
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' The sheet of row RigaCorrente: images at the top right first, then headings and
    ''' "label: value" lines from the top left (narrower beside the images), the page number below.
    ''' On a printer page libgdiplus places text as if the unit were points whatever PageUnit says,
    ''' so printing works in points (0.72 of the hundredth of an inch of MarginBounds); the
    ''' preview keeps its own unit, where text and drawings already agree.
    ''' </summary>
    Private Sub Documento_PrintPage(sender As Object, e As PrintPageEventArgs)
        Dim g As Graphics = e.Graphics
        Dim Scala As Single = 1
        If sender IsNot ppcAnteprima.Document Then
            g.PageUnit = GraphicsUnit.Point
            Scala = 0.72F
        End If
        Dim Area As New RectangleF(e.MarginBounds.X * Scala, e.MarginBounds.Y * Scala, e.MarginBounds.Width * Scala, e.MarginBounds.Height * Scala)
        Dim Box As New SizeF(Area.Width / 4, Area.Width / 3)
        Dim Spazio As Single = 10 * Scala

        ' NoClip: libgdiplus clips text drawn in a rectangle on a printer page away entirely.
        Using fntTitolo As New Font(FontFamily.GenericSansSerif, 14, FontStyle.Bold), fntTesto As New Font(FontFamily.GenericSansSerif, 10), fntPiede As New Font(FontFamily.GenericSansSerif, 8),
              Formato As New StringFormat(StringFormatFlags.NoClip), Centro As New StringFormat(StringFormatFlags.NoClip) With {.Alignment = StringAlignment.Center}
            If dtDetails IsNot Nothing AndAlso RigaCorrente < dtDetails.Rows.Count Then
                Dim Riga As DataRow = dtDetails.Rows(RigaCorrente)

                Dim FondoImmagini As Single = Area.Top
                For Each Campo As clsCampoReport In CampiReport.Where(Function(c) c.Tipo = TipoCampoReport.Tipo_Image)
                    Dim Altezza As Single = DisegnaImmagine(g, Valore(Riga, Campo.DataField), New RectangleF(Area.Right - Box.Width, FondoImmagini, Box.Width, Box.Height))
                    If Altezza > 0 Then FondoImmagini += Altezza + Spazio
                Next

                Dim Y As Single = Area.Top
                For Each Campo As clsCampoReport In CampiReport
                    Dim Testo As String
                    Dim Carattere As Font = fntTesto
                    Select Case Campo.Tipo
                        Case TipoCampoReport.Tipo_Image
                            Continue For
                        Case TipoCampoReport.Tipo_Label
                            Testo = ConfigurazioniSoftware.DescrizioniInLingua(Campo.LabelIndex)
                            Carattere = fntTitolo
                        Case Else
                            Dim Contenuto As String = Valore(Riga, Campo.DataField)
                            If Campo.SuppressIfNoValue AndAlso Contenuto.Length = 0 Then Continue For
                            Testo = ConfigurazioniSoftware.DescrizioniInLingua(Campo.LabelIndex) & ": " & Contenuto
                    End Select

                    Dim Larghezza As Single = If(Y < FondoImmagini, Area.Width - Box.Width - Spazio, Area.Width)
                    Dim Alto As Single = g.MeasureString(Testo, Carattere, New SizeF(Larghezza, Area.Height), Formato).Height
                    g.DrawString(Testo, Carattere, Brushes.Black, New RectangleF(Area.Left, Y, Larghezza, Alto), Formato)
                    Y += Alto
                    If Campo.Tipo = TipoCampoReport.Tipo_Label Then
                        g.DrawLine(Pens.Black, Area.Left, Y, Area.Left + Larghezza, Y)
                        Y += Spazio
                    End If
                    Y += Spazio / 2
                Next
            End If

            g.DrawString(ConfigurazioniSoftware.DescrizioniInLingua(866) & " " & (RigaCorrente + 1) & " / " & NumeroPagine, fntPiede, Brushes.Black, New RectangleF(Area.Left, Area.Bottom + Spazio, Area.Width, fntPiede.GetHeight(g) + Spazio), Centro)
        End Using

        RigaCorrente += 1
        e.HasMorePages = RigaCorrente < NumeroPagine
    End Sub

    ''' <summary>
    ''' The field's value as text: dates short, DBNull and missing columns empty.
    ''' </summary>
    Private Shared Function Valore(ByVal Riga As DataRow, ByVal DataField As String) As String
        If String.IsNullOrEmpty(DataField) OrElse Not Riga.Table.Columns.Contains(DataField) OrElse IsDBNull(Riga(DataField)) Then Return String.Empty
        If TypeOf Riga(DataField) Is Date Then Return CDate(Riga(DataField)).ToShortDateString
        Return Riga(DataField).ToString
    End Function

    ''' <summary>
    ''' Draws the image file PathImages &amp; NomeFile scaled to fit the box, at its top right, and
    ''' returns the height drawn: 0 when there is no name, no file or no image. The file is read
    ''' into memory, so it stays free.
    ''' </summary>
    Private Function DisegnaImmagine(ByVal g As Graphics, ByVal NomeFile As String, ByVal Box As RectangleF) As Single
        If NomeFile.Length = 0 OrElse Not IO.File.Exists(PathImages & NomeFile) Then Return 0
        Try
            Using Flusso As New IO.MemoryStream(IO.File.ReadAllBytes(PathImages & NomeFile)), Immagine As Image = Image.FromStream(Flusso)
                Dim Scala As Double = Math.Min(Box.Width / Immagine.Width, Box.Height / Immagine.Height)
                Dim Dimensione As New SizeF(CSng(Immagine.Width * Scala), CSng(Immagine.Height * Scala))
                g.DrawImage(Immagine, New RectangleF(Box.Right - Dimensione.Width, Box.Top, Dimensione.Width, Dimensione.Height))
                Return Dimensione.Height
            End Using
        Catch ex As ArgumentException
            Return 0
        End Try
    End Function

#Region "Anteprima"
    Private Sub btnStampa_Click(sender As Object, e As EventArgs) Handles btnStampa.Click
        Cursor = Cursors.WaitCursor
        Stampa()
        Cursor = Cursors.Default
    End Sub

    Private Sub btnPrecedente_Click(sender As Object, e As EventArgs) Handles btnPrecedente.Click
        ppcAnteprima.StartPage = Math.Max(0, ppcAnteprima.StartPage - 1)
    End Sub

    Private Sub btnSuccessivo_Click(sender As Object, e As EventArgs) Handles btnSuccessivo.Click
        ppcAnteprima.StartPage = Math.Min(NumeroPagine - 1, ppcAnteprima.StartPage + 1)
    End Sub

    Private Sub btnChiudi_Click(sender As Object, e As EventArgs) Handles btnChiudi.Click
        Close()
    End Sub

    Private Sub ppcAnteprima_StartPageChanged(sender As Object, e As EventArgs) Handles ppcAnteprima.StartPageChanged
        AggiornaPagina()
    End Sub

    ''' <summary>
    ''' Page number of the preview and the previous/next buttons it allows.
    ''' </summary>
    Private Sub AggiornaPagina()
        Dim Pagina As Integer = ppcAnteprima.StartPage + 1
        lblPagina.Text = ConfigurazioniSoftware.DescrizioniInLingua(866) & " " & Pagina & " / " & NumeroPagine
        btnPrecedente.Enabled = Pagina > 1
        btnSuccessivo.Enabled = Pagina < NumeroPagine
    End Sub
#End Region
End Class
