Imports System.Drawing.Printing
Imports Xunit

''' <summary>
''' VIDEO and STAMPA: the employee sheets in the preview and on the default printer (the CUPS-PDF
''' printer, whose PDFs land in ~/PDF), the question on unsaved edits, and the photo on the sheet,
''' seen on the pages the preview's own document draws.
''' </summary>
Public Class StampaTests

    Private Shared ReadOnly Assunzione As New Date(2020, 3, 1)

    ''' <summary>
    ''' Rossi with the red scanned photo, notes and a hiring date, Bianchi without notes, Verdi with
    ''' notes and a stored photo whose file is gone.
    ''' </summary>
    Private Function TreDipendenti(ByVal Cartella As String, Optional ByVal Indirizzo As String = "Via Roma 1") As Anagrafica
        ' The red photo is the scanner's only source.
        IO.Directory.Delete(IO.Path.Combine(Cartella, "Scanner"), True)
        IO.Directory.CreateDirectory(IO.Path.Combine(Cartella, "Scanner"))
        Using Foto As New Bitmap(90, 120)
            Using g As Graphics = Graphics.FromImage(Foto)
                g.Clear(Color.Red)
            End Using
            Foto.Save(IO.Path.Combine(Cartella, "Scanner", "foto.png"), Imaging.ImageFormat.Png)
        End Using
        Dim Modulo As Anagrafica = ApriAnagrafica(Cartella)
        Inserisci(Modulo, "Rossi", "Mario", 0, "txtIndirizzo", Indirizzo, "txtNote", "Preferisce turni di mattina")
        Leggi(Of DateTimePicker)(Modulo, "txtDataAssunzione").Value = Assunzione
        Quando(Of Scanner.Scan)(Sub(s)
                                    Clicca(s, "Acquisisci")
                                    Clicca(s, "OK")
                                End Sub)
        Clic(Leggi(Of Button)(Modulo, "btnScan"))
        Premi(Modulo, "SALVA")
        Inserisci(Modulo, "Bianchi", "Anna", 0, "txtCitta", "Bologna")
        Inserisci(Modulo, "Verdi", "Luca", 0, "txtNote", "Patente C", "txtFoto", "mancante.jpg")
        Return Modulo
    End Function

    ''' <summary>
    ''' The pages of the preview's document, drawn again into bitmaps.
    ''' </summary>
    Private Function Pagine(ByVal Anteprima As Form) As Bitmap()
        Dim Documento As PrintDocument = Leggi(Of PrintPreviewControl)(Anteprima, "ppcAnteprima").Document
        Dim Controller As New PreviewPrintController
        Documento.PrintController = Controller
        Documento.Print()
        Return Controller.GetPreviewPageInfo.Select(Function(p) DirectCast(p.Image, Bitmap)).ToArray
    End Function

    ''' <summary>
    ''' Bounds of the red (photo) pixels of the page; empty when there are none.
    ''' </summary>
    Private Function Rosso(ByVal Foglio As Bitmap) As Rectangle
        Dim Zona As Rectangle = Rectangle.Empty
        For x As Integer = 0 To Foglio.Width - 1 Step 2
            For y As Integer = 0 To Foglio.Height - 1 Step 2
                Dim c As Color = Foglio.GetPixel(x, y)
                If c.R > 200 AndAlso c.G < 60 AndAlso c.B < 60 Then Zona = If(Zona.IsEmpty, New Rectangle(x, y, 1, 1), Rectangle.Union(Zona, New Rectangle(x, y, 1, 1)))
            Next
        Next
        Return Zona
    End Function

    Private Function Comando(ByVal Programma As String, ByVal Argomenti As String) As String
        Dim Info As New ProcessStartInfo(Programma, Argomenti) With {.UseShellExecute = False, .RedirectStandardOutput = True, .StandardOutputEncoding = Text.Encoding.UTF8}
        Using Processo As Process = Process.Start(Info)
            Dim Uscita As String = Processo.StandardOutput.ReadToEnd
            Processo.WaitForExit()
            Return Uscita
        End Using
    End Function

    Private ReadOnly CartellaPdf As String = IO.Path.Combine(Environment.GetEnvironmentVariable("HOME"), "PDF")

    Private Function PdfPresenti() As String()
        Return If(IO.Directory.Exists(CartellaPdf), IO.Directory.GetFiles(CartellaPdf, "*.pdf"), New String() {})
    End Function

    ''' <summary>
    ''' Number of the last job CUPS has taken (Print hands the job over before it returns).
    ''' </summary>
    Private Function UltimoLavoro() As Integer
        Return Comando("lpstat", "-W all -o").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(r) Integer.Parse(r.Split(" "c)(0).Split("-"c).Last)).DefaultIfEmpty(0).Max
    End Function

    <Fact>
    Public Sub Video_AnteprimaDiUnFoglioPerDipendenteConLaFoto()
        Dim Cartella As String = NuovaCartellaDati()
        SuUi(Sub()
                 Dim Modulo As Anagrafica = TreDipendenti(Cartella)
                 Dim Fogli As Bitmap() = Nothing
                 Dim Pagina As String = Nothing
                 Quando(Of Reports.ReportConfig_New)(Sub(f)
                                                         Pagina = Leggi(Of Label)(f, "lblPagina").Text
                                                         Fogli = Pagine(f)
                                                         f.Close()
                                                     End Sub)
                 Premi(Modulo, "VIDEO")
                 Assert.Equal("Pagina 1 / 3", Pagina)
                 Assert.Equal(3, Fogli.Length)
                 Assert.False(Rosso(Fogli(0)).IsEmpty)
                 Assert.True(Rosso(Fogli(1)).IsEmpty)
                 Assert.True(Rosso(Fogli(2)).IsEmpty)
             End Sub)
    End Sub

    <Fact>
    Public Sub Stampa_FogliSullaStampantePredefinitaSenzaAnteprima()
        Dim Cartella As String = NuovaCartellaDati()
        ' CUPS-PDF names the file after the job's title, so a file of an earlier run is written again.
        Dim Inizio As Date = Date.Now.AddSeconds(-1)
        SuUi(Sub()
                 Dim Modulo As Anagrafica = TreDipendenti(Cartella)
                 ' A preview would stay open and fail the test after a minute.
                 Premi(Modulo, "STAMPA")
             End Sub)

        ' Our PDF: a new one holding our employees; CUPS-PDF may take a while.
        Dim Testo As String = String.Empty
        For i As Integer = 1 To 120
            Testo = PdfPresenti.Where(Function(f) IO.File.GetLastWriteTime(f) >= Inizio).Select(Function(f) Comando("pdftotext", "-q """ & f & """ -")).FirstOrDefault(Function(t) t.Contains("Patente C"))
            If Testo IsNot Nothing Then Exit For
            Threading.Thread.Sleep(500)
        Next
        Assert.NotNull(Testo)
        Dim Fogli As String() = Testo.Split({ControlChars.FormFeed}, StringSplitOptions.RemoveEmptyEntries).Where(Function(p) p.Trim.Length > 0).ToArray
        Assert.Equal(3, Fogli.Length)
        ' The heading label opens every sheet ("Dati anagrafici": pdftotext may drop the "fi").
        Assert.All(Fogli, Sub(f) Assert.StartsWith("Dati anagra", f.Trim))
        Assert.Contains("Cognome: Rossi", Fogli(0))
        Assert.Contains("Indirizzo: Via Roma 1", Fogli(0))
        Assert.Contains("Data assunzione: " & Assunzione.ToShortDateString, Fogli(0))
        Assert.Contains("Note: Preferisce turni di mattina", Fogli(0))
        Assert.Contains("Città: Bologna", Fogli(1))
        Assert.Contains("Note contratto:", Fogli(1))
        Assert.DoesNotContain("Note:", Fogli(1))
        Assert.Contains("Note: Patente C", Fogli(2))
    End Sub

    <Fact>
    Public Sub ModificheNonSalvate_VideoEStampaChiedonoPrima()
        Dim Cartella As String = NuovaCartellaDati()
        Dim Lavoro As Integer = UltimoLavoro()
        SuUi(Sub()
                 Dim Modulo As Anagrafica = ApriAnagrafica(Cartella)
                 Inserisci(Modulo, "Rossi", "Mario", 0)
                 Scrivi(Modulo, "txtCognome", "Rossini")
                 ' No keeps the edit and shows nothing: an open preview would fail the test.
                 Rispondi(DialogResult.No)
                 Premi(Modulo, "VIDEO")
                 Assert.Contains("Le modifiche non sono state salvate.", Messaggi.Last)
                 Rispondi(DialogResult.No)
                 Premi(Modulo, "STAMPA")
                 Assert.Contains("Le modifiche non sono state salvate.", Messaggi.Last)
                 Assert.Equal(Lavoro, UltimoLavoro())
                 Assert.Equal("Rossini", Testo(Modulo, "txtCognome"))
                 ' Yes drops the edit and goes on.
                 Rispondi(DialogResult.Yes)
                 Quando(Of Reports.ReportConfig_New)(Sub(f) f.Close())
                 Premi(Modulo, "VIDEO")
                 Assert.Equal("Rossi", Testo(Modulo, "txtCognome"))
             End Sub)
    End Sub
End Class
