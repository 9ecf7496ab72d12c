Imports System.IO
Imports Xunit

''' <summary>
''' Badges to PDF: the WORD button, the StampaParametri dialog and WordExport.ExportData, which
''' fills the Word template per employee and has LibreOffice convert it. Only the Tutti test (three)
''' and the Seleziona test (two) convert.
''' </summary>
Public Class TesseriniTests

    <Fact>
    Public Sub Dialogo_ModelloAlberoPerTipoNellOrdineESpunte()
        Dim Cartella As String = NuovaCartellaDati()
        SuUi(Sub()
                 Dim Modulo As Anagrafica = TreDipendenti(Cartella)
                 Quando(Of StampaParametri)(Sub(f)
                     Dim Modello As ComboBox = Leggi(Of ComboBox)(f, "cmbTemplate")
                     Dim Ordine As ComboBox = Leggi(Of ComboBox)(f, "cmbOrdinamento")
                     Dim Albero As TreeView = Leggi(Of TreeView)(f, "tvwDipendenti")
                     Assert.Contains("Tesserino.docx", Modello.Items.Cast(Of Object).Select(Function(o) o.ToString))
                     Assert.Equal("Tesserino.docx", Modello.Text)
                     Assert.False(Ordine.Visible OrElse Albero.Visible)

                     Leggi(Of RadioButton)(f, "optSeleziona").PerformClick()
                     Assert.True(Ordine.Visible AndAlso Albero.Visible AndAlso Leggi(Of Control)(f, "lblOrdinamento").Visible)
                     Assert.Equal({"Assunzione diretta: Rossi Mario, Verdi Luca", "Subappalto: Bianchi Anna"}, Gruppi(Albero))
                     Ordine.SelectedValue = "Codice"
                     Assert.Equal({"Assunzione diretta: Verdi Luca, Rossi Mario", "Subappalto: Bianchi Anna"}, Gruppi(Albero))

                     ' A group click sets the group and its employees; an employee click only that one.
                     ClicNodo(Albero, Albero.Nodes(0))
                     Assert.Equal("ON ON ON", Segni(Albero.Nodes(0)))
                     ClicNodo(Albero, Albero.Nodes(0).Nodes(1))
                     Assert.Equal("ON ON OFF", Segni(Albero.Nodes(0)))
                     ClicNodo(Albero, Albero.Nodes(1).Nodes(0))
                     Assert.Equal("OFF ON", Segni(Albero.Nodes(1)))
                     ClicNodo(Albero, Albero.Nodes(0))
                     Assert.Equal("OFF OFF OFF", Segni(Albero.Nodes(0)))

                     Leggi(Of RadioButton)(f, "optAll").PerformClick()
                     Assert.False(Ordine.Visible OrElse Albero.Visible)
                     Clicca(f, "Annulla")
                 End Sub)
                 Premi(Modulo, "WORD")
             End Sub)
    End Sub

    <Fact>
    Public Sub Tutti_UnPdfPerDipendenteConISuoiCampi()
        Dim Cartella As String = NuovaCartellaDati()
        Dim Uscita As String = Path.Combine(Cartella, "Tesserini")
        SuUi(Sub()
                 Dim Modulo As Anagrafica = TreDipendenti(Cartella)
                 Quando(Of StampaParametri)(Sub(f)
                     ScegliCartella(f, Uscita)
                     ConfermaPostata(f)
                 End Sub)
                 ChiudiAFineEsportazione()
                 Premi(Modulo, "WORD")
             End Sub)
        Assert.Equal({"Bianchi_Anna_1.pdf", "Rossi_Mario_3.pdf", "Verdi_Luca_2.pdf"}, Pdf(Uscita))
        Contiene(Path.Combine(Uscita, "Rossi_Mario_3.pdf"), "Cognome: Rossi", "Nome: Mario", "Matricola: M03", "Qualifica: Operaio", "Squadra: Alfa & <Beta>", "Data assunzione: " & Today.ToShortDateString)
        Contiene(Path.Combine(Uscita, "Bianchi_Anna_1.pdf"), "Cognome: Bianchi", "Nome: Anna", "Autorizzazione subappalto: AUT-7")
        Contiene(Path.Combine(Uscita, "Verdi_Luca_2.pdf"), "Cognome: Verdi", "Matricola: M02")
    End Sub

    <Fact>
    Public Sub Seleziona_SoloIDipendentiSegnati()
        Dim Cartella As String = NuovaCartellaDati()
        Dim Uscita As String = Path.Combine(Cartella, "Tesserini")
        SuUi(Sub()
                 Dim Modulo As Anagrafica = TreDipendenti(Cartella)
                 Quando(Of StampaParametri)(Sub(f)
                     Leggi(Of RadioButton)(f, "optSeleziona").PerformClick()
                     Dim Albero As TreeView = Leggi(Of TreeView)(f, "tvwDipendenti")
                     ClicNodo(Albero, Albero.Nodes(0).Nodes(1))
                     ClicNodo(Albero, Albero.Nodes(1).Nodes(0))
                     ScegliCartella(f, Uscita)
                     ConfermaPostata(f)
                 End Sub)
                 ChiudiAFineEsportazione()
                 Premi(Modulo, "WORD")
             End Sub)
        Assert.Equal({"Bianchi_Anna_1.pdf", "Verdi_Luca_2.pdf"}, Pdf(Uscita))
        Contiene(Path.Combine(Uscita, "Verdi_Luca_2.pdf"), "Cognome: Verdi", "Nome: Luca", "Qualifica: Impiegato")
    End Sub

    <Fact>
    Public Sub Modello_SceltoEPreselezionatoAncheDopoIlRiavvio()
        Dim Cartella As String = NuovaCartellaDati()
        File.Copy(Path.Combine(Cartella, "Doc", "Tesserino.docx"), Path.Combine(Cartella, "Doc", "Visitatori.docx"))
        SuUi(Sub()
                 Dim Modulo As Anagrafica = ApriAnagrafica(Cartella)
                 Inserisci(Modulo, "Rossi", "Mario", 0)
                 ' Seleziona with no employee marked: the choice is kept and nothing is converted.
                 Quando(Of StampaParametri)(Sub(f)
                     Leggi(Of RadioButton)(f, "optSeleziona").PerformClick()
                     Leggi(Of ComboBox)(f, "cmbTemplate").SelectedItem = "Visitatori.docx"
                     ConfermaPostata(f)
                 End Sub)
                 ChiudiAFineEsportazione()
                 Premi(Modulo, "WORD")
                 Assert.Equal("Visitatori.docx", ModelloProposto(Modulo))
                 Modulo.Close()

                 Quando(Of Ricerca.Dipendenti)(AddressOf Conferma)
                 Assert.Equal("Visitatori.docx", ModelloProposto(ApriAnagrafica(Cartella)))
             End Sub)
    End Sub

    ''' <summary>
    ''' Three employees of two hiring types, entered in the register: codes 1 Bianchi (subcontract),
    ''' 2 Verdi and 3 Rossi (direct hire).
    ''' </summary>
    Private Shared Function TreDipendenti(ByVal Cartella As String) As Anagrafica
        Dim Modulo As Anagrafica = ApriAnagrafica(Cartella)
        Inserisci(Modulo, "Bianchi", "Anna", 1, "txtAutorizzazioneSubAppalto", "AUT-7")
        Inserisci(Modulo, "Verdi", "Luca", 0, "txtMatricola", "M02", "cmbQualifica", "Impiegato")
        Inserisci(Modulo, "Rossi", "Mario", 0, "txtMatricola", "M03", "cmbQualifica", "Operaio", "cmbSquadra", "Alfa & <Beta>")
        Return Modulo
    End Function

    ''' <summary>
    ''' The folder normally comes from the FolderBrowserDialog of btnPath, which leaves it in the
    ''' disabled txtPath; that text is what the dialog hands on, so it is set here directly.
    ''' </summary>
    Private Shared Sub ScegliCartella(ByVal Dialogo As Form, ByVal Percorso As String)
        Leggi(Of Control)(Dialogo, "txtPath").Text = Percorso & "\"
    End Sub

    ''' <summary>
    ''' The export dialog exports as soon as it shows and enables Chiudi when done: it is closed then.
    ''' </summary>
    Private Shared Sub ChiudiAFineEsportazione()
        Quando(Of WordExport.ExportData)(Sub(f)
            Dim Chiudi As Control = Leggi(Of Control)(f, "btnChiudi")
            If Chiudi.Enabled Then f.Close() Else AddHandler Chiudi.EnabledChanged, Sub() f.Close()
        End Sub)
    End Sub

    ''' <summary>
    ''' Conferma opens the export dialog modally; the click is posted, since Mono's timer that answers
    ''' the dialogs does not tick again while its own handler is still running.
    ''' </summary>
    Private Shared Sub ConfermaPostata(ByVal Dialogo As Form)
        Dialogo.BeginInvoke(New Action(Sub() Conferma(Dialogo)))
    End Sub

    Private Shared Function ModelloProposto(ByVal Modulo As Anagrafica) As String
        Dim Visto As String = Nothing
        Quando(Of StampaParametri)(Sub(f)
            Visto = Leggi(Of Control)(f, "cmbTemplate").Text
            Clicca(f, "Annulla")
        End Sub)
        Premi(Modulo, "WORD")
        Return Visto
    End Function

    Private Shared Sub ClicNodo(ByVal Albero As TreeView, ByVal Nodo As TreeNode)
        Chiama(Albero, "OnNodeMouseClick", New TreeNodeMouseClickEventArgs(Nodo, MouseButtons.Left, 1, 0, 0))
    End Sub

    Private Shared Function Gruppi(ByVal Albero As TreeView) As String()
        Return Albero.Nodes.Cast(Of TreeNode).Select(Function(g) g.Text & ": " & String.Join(", ", g.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))).ToArray
    End Function

    Private Shared Function Segni(ByVal Gruppo As TreeNode) As String
        Return String.Join(" ", {Gruppo}.Concat(Gruppo.Nodes.Cast(Of TreeNode)).Select(Function(n) n.ImageKey))
    End Function

    Private Shared Function Pdf(ByVal Cartella As String) As String()
        Return Directory.GetFiles(Cartella, "*.pdf").Select(Function(p) Path.GetFileName(p)).OrderBy(Function(n) n).ToArray
    End Function

    ''' <summary>
    ''' The PDF's text, read with pdftotext, holds every line given.
    ''' </summary>
    Private Shared Sub Contiene(ByVal File As String, ParamArray Righe() As String)
        Using Processo As Process = Process.Start(New ProcessStartInfo("pdftotext", "-layout """ & File & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim Testo As String = Processo.StandardOutput.ReadToEnd
            Processo.WaitForExit(10000)
            For Each Riga As String In Righe
                Assert.Contains(Riga, Testo)
            Next
        End Using
    End Sub
End Class
