' Drives the Anagrafica register through the helpers of Ambiente. Each test copies the shipped
' data with NuovaCartellaDati, runs its UI steps inside SuUi, then reads Dipendenti.xml from that
' folder to check what was written. Answers to message boxes (Rispondi) and to dialogs (Quando)
' must be queued before the step that opens them, because the timer only answers what is already
' queued. SuUi fails if a box is left unanswered or a queued answer goes unused. Opening the
' register on an archive that already holds employees shows Ricerca.Dipendenti, so those opens
' queue an answer for it first.
Imports Xunit

''' <summary>
''' The record jobs of the register: new, save, abandon, delete, navigation, search, and the
''' guards around them.
''' </summary>
Public Class AnagraficaTests

    <Fact>
    Public Sub Salva_DaiCodiciInOrdineERifiutaIDoppioni()
        Dim Cartella As String = NuovaCartellaDati()
        ' On the fresh folder the saves get codes 1 and 2 in turn.
        SuUi(Sub()
                 Dim Modulo As Anagrafica = ApriAnagrafica(Cartella)
                 ' After surname, name and hiring type, Inserisci takes name/value pairs, so each
                 ' odd argument is a control name that is read by reflection.
                 Assert.Equal("1", Inserisci(Modulo, "Rossi", "Mario", 0, "txtIndirizzo", "Via Roma 1", "txtTelefono", "0511234", "txtMail", "mario@rossi.it", "txtMatricola", "M01", "txtLivello", "3", "cmbQualifica", "Operaio", "cmbContrattoDescrizione", "Metalmeccanico", "cmbSquadra", "Alfa", "txtNote", "Primo"))
                 ' Inserisci sets the hiring type before the field pairs, so the type-1 field is
                 ' filled while it is the one shown.
                 Assert.Equal("2", Inserisci(Modulo, "Bianchi", "Anna", 1, "txtAutorizzazioneSubAppalto", "AUT-7"))
                 ' The duplicate below opens one message box, and its answer must be queued first.
                 ' Otherwise the save would wait on it until SuUi's one-minute timeout.
                 Rispondi(DialogResult.OK)
                 ' These match the first employee once case and outer spaces are ignored, so the
                 ' save is refused, txtCodice stays empty and no third row is written.
                 Assert.Equal(String.Empty, Inserisci(Modulo, " rossi", "MARIO ", 2))
                 ' Messaggi holds the title and text of each answered box, so Last is the
                 ' duplicate warning naming the existing employee.
                 Assert.Contains("Rossi Mario", Messaggi.Last)
             End Sub)
        Dim Archivio As New DataTable
        ' This reads the file after SuUi, so it checks what the register saved rather than its
        ' in-memory table.
        Archivio.ReadXml(IO.Path.Combine(Cartella, "Dipendenti.xml"))
        Assert.Equal(2, Archivio.Rows.Count)
        ' Rows keep the order of the saves: row 0 is the first, row 1 the second.
        Assert.Equal("AUT-7", Archivio.Rows(1)("AutorizzazioneSubAppalto"))
        Assert.Equal("M01", Archivio.Rows(0)("Matricola"))

        ' An archive that keeps Cap as a number can't take a foreign one: that save adds nothing
        ' and gives no code, and the next one adds the employee without touching the others.
        Archivio.Columns.Remove("Cap")
        ' The new column is typed Integer, and WriteSchema keeps that type in the file so the
        ' register reads Cap back as a number.
        Archivio.Columns.Add("Cap", GetType(Integer))
        Archivio.WriteXml(IO.Path.Combine(Cartella, "Dipendenti.xml"), XmlWriteMode.WriteSchema)
        SuUi(Sub()
                 ' The archive is no longer empty, so opening shows the search dialog, which
                 ' Conferma answers.
                 Quando(Of Ricerca.Dipendenti)(AddressOf Conferma)
                 Dim Modulo As Anagrafica = ApriAnagrafica(Cartella)
                 ' No message box is queued here, so the refused save must show none, or SuUi
                 ' would end in its timeout.
                 Assert.Equal(String.Empty, Inserisci(Modulo, "Verdi", "Luca", 0, "txtCap", "SW1A 1AA"))
                 ' The record is still being edited, so a numeric Cap and a second save complete
                 ' the same new employee.
                 Scrivi(Modulo, "txtCap", "40100")
                 Premi(Modulo, "SALVA")
                 Assert.Equal("3", Testo(Modulo, "txtCodice"))
             End Sub)
        Archivio = New DataTable
        Archivio.ReadXml(IO.Path.Combine(Cartella, "Dipendenti.xml"))
        ' The row order shows the refused save left nothing between Bianchi and Verdi.
        Assert.Equal({"Rossi", "Bianchi", "Verdi"}, Archivio.Rows.Cast(Of DataRow).Select(Function(r) r("Cognome")).ToArray)
    End Sub

    <Fact>
    Public Sub Navigazione_AbbandonaEdElimina()
        Dim Cartella As String = NuovaCartellaDati()
        SuUi(Sub()
                 Dim Modulo As Anagrafica = ApriAnagrafica(Cartella)
                 ' Three hiring types are used, each with its own field: 0 matricola, 1
                 ' subcontract authorisation, 3 client details.
                 Inserisci(Modulo, "Rossi", "Mario", 0, "txtMatricola", "M01", "cmbQualifica", "Operaio")
                 Inserisci(Modulo, "Bianchi", "Anna", 1, "txtAutorizzazioneSubAppalto", "AUT-7")
                 Inserisci(Modulo, "Verdi", "Luca", 3, "txtGeneralitaCommittente", "Ditta Srl")

                 ' Each navigation step refills the fields from the record and switches the
                 ' visible type fields with it.
                 Premi(Modulo, "PRIMO")
                 Assert.Equal("Rossi", Testo(Modulo, "txtCognome"))
                 Assert.Equal("M01", Testo(Modulo, "txtMatricola"))
                 Assert.Equal("Operaio", Testo(Modulo, "cmbQualifica"))
                 Assert.True(Leggi(Of Control)(Modulo, "txtMatricola").Visible)
                 Premi(Modulo, "SUCCESSIVO")
                 Assert.Equal("AUT-7", Testo(Modulo, "txtAutorizzazioneSubAppalto"))
                 Assert.True(Leggi(Of Control)(Modulo, "txtAutorizzazioneSubAppalto").Visible)
                 ' The type-1 record hides the type-0 field.
                 Assert.False(Leggi(Of Control)(Modulo, "txtMatricola").Visible)
                 Premi(Modulo, "ULTIMO")
                 Assert.Equal("Ditta Srl", Testo(Modulo, "txtGeneralitaCommittente"))
                 Premi(Modulo, "PRECEDENTE")
                 Assert.Equal("Bianchi", Testo(Modulo, "txtCognome"))

                 ' No answer is queued, so Abbandona must restore the stored values without any
                 ' prompt.
                 Scrivi(Modulo, "txtCognome", "Bianchini")
                 Premi(Modulo, "ABBANDONA")
                 Assert.Equal("Bianchi", Testo(Modulo, "txtCognome"))

                 ' Deletion asks for confirmation. Yes removes Bianchi, and the register then
                 ' shows Rossi.
                 Rispondi(DialogResult.Yes)
                 Premi(Modulo, "ELIMINA")
                 Assert.Contains("Bianchi Anna", Messaggi.Last)
                 Assert.Equal("Rossi", Testo(Modulo, "txtCognome"))
                 ' With three records and the middle one deleted, ULTIMO then PRECEDENTE landing
                 ' on Rossi proves only two remain.
                 Premi(Modulo, "ULTIMO")
                 Premi(Modulo, "PRECEDENTE")
                 Assert.Equal("Rossi", Testo(Modulo, "txtCognome"))
             End Sub)
        Dim Archivio As New DataTable
        Archivio.ReadXml(IO.Path.Combine(Cartella, "Dipendenti.xml"))
        ' The deletion reached the file without any further save.
        Assert.Equal(2, Archivio.Rows.Count)
    End Sub

    <Fact>
    Public Sub DataFineRapporto_SenzaDataRestaSenzaDataDopoIlRiavvio()
        Dim Cartella As String = NuovaCartellaDati()
        SuUi(Sub()
                 Dim Modulo As Anagrafica = ApriAnagrafica(Cartella)
                 Premi(Modulo, "NUOVO")
                 Scrivi(Modulo, "txtCognome", "Rossi")
                 Leggi(Of DateTimePicker)(Modulo, "txtDataAssunzione").Value = New Date(2020, 3, 1)
                 ' OnLinkClicked is called through Chiama with a null link, and it leaves Rossi
                 ' with no end date.
                 Chiama(Leggi(Of LinkLabel)(Modulo, "lnkNoDataLicenziamento"), "OnLinkClicked", New LinkLabelLinkClickedEventArgs(Nothing))
                 Premi(Modulo, "SALVA")
                 Inserisci(Modulo, "Bianchi", "Anna", 0)
                 ' Bianchi is saved once by Inserisci, then saved again with an end date, which
                 ' updates the same record.
                 Leggi(Of DateTimePicker)(Modulo, "txtDataLicenziamento").Value = New Date(2024, 6, 30)
                 Premi(Modulo, "SALVA")
                 ' Everything was saved, so the close raises no prompt, and none is queued.
                 Modulo.Close()

                 Quando(Of Ricerca.Dipendenti)(AddressOf Conferma)
                 ' Reopening reads both records from disk, and Conferma leaves the register on
                 ' Bianchi.
                 Modulo = ApriAnagrafica(Cartella)
                 Dim Fine As Configurazioni.MyDateBox = Leggi(Of Configurazioni.MyDateBox)(Modulo, "txtDataLicenziamento")
                 Assert.Equal("Bianchi", Testo(Modulo, "txtCognome"))
                 Assert.Equal(New Date(2024, 6, 30), Fine.Value.Date)
                 ' NoDataValue is the text the box shows when it holds no date, so a dated record
                 ' must not show it.
                 Assert.NotEqual(Fine.NoDataValue, Fine.Text)
                 Premi(Modulo, "PRIMO")
                 Assert.Equal("Rossi", Testo(Modulo, "txtCognome"))
                 ' Rossi's missing date survives the save and reload as the no-date text.
                 Assert.Equal(Fine.NoDataValue, Fine.Text)
             End Sub)
    End Sub

    <Fact>
    Public Sub TipoAssunzione_OgniTipoMostraISuoiCampi_AncheDopoLAvvio()
        Dim Cartella As String = NuovaCartellaDati()
        ' Joins, in a fixed order, the names of the five type fields that are visible, so each
        ' case compares one string.
        Dim Visibili As Func(Of Form, String) = Function(Modulo) String.Join(" ", {"txtMatricola", "txtLivello", "cmbQualifica", "txtAutorizzazioneSubAppalto", "txtGeneralitaCommittente"}.Where(Function(Campo) Leggi(Of Control)(Modulo, Campo).Visible))
        SuUi(Sub()
                 Dim Modulo As Anagrafica = ApriAnagrafica(Cartella)
                 ' A new register starts on type 0, whose fields are matricola, level and
                 ' qualification.
                 Assert.Equal("txtMatricola txtLivello cmbQualifica", Visibili(Modulo))
                 For Each Tipo As Integer In {1, 2, 3}
                     Leggi(Of ComboBox)(Modulo, "cmbTipoAssunzione").SelectedValue = Tipo
                     ' Types 1, 2 and 3 pick entries 0, 1 and 2, so type 2 shows txtMatricola
                     ' alone.
                     Assert.Equal({"txtAutorizzazioneSubAppalto", "txtMatricola", "txtGeneralitaCommittente"}(Tipo - 1), Visibili(Modulo))
                 Next
                 Inserisci(Modulo, "Rossi", "Mario", 0)
                 Modulo.Close()
                 ' Reopening checks that the fields follow the loaded record's type, not only
                 ' changes to the combo.
                 Quando(Of Ricerca.Dipendenti)(AddressOf Conferma)
                 Modulo = ApriAnagrafica(Cartella)
                 Assert.Equal("txtMatricola txtLivello cmbQualifica", Visibili(Modulo))
             End Sub)
    End Sub

    ''' <summary>
    ''' An archive of three employees, written through the register.
    ''' </summary>
    Private Shared Function ArchivioDiTre() As String
        ' The folder is empty, so no search dialog shows. The first employee carries the combo
        ' texts that later tests expect among the suggestions.
        Dim Cartella As String = NuovaCartellaDati()
        SuUi(Sub()
                 Dim Modulo As Anagrafica = ApriAnagrafica(Cartella)
                 Inserisci(Modulo, "Rossi", "Mario", 0, "cmbQualifica", "Operaio", "cmbContrattoDescrizione", "Metalmeccanico", "cmbSquadra", "Alfa")
                 Inserisci(Modulo, "Bianchi", "Anna", 1)
                 Inserisci(Modulo, "Verdi", "Luca", 2)
                 Modulo.Close()
             End Sub)
        Return Cartella
    End Function

    <Fact>
    Public Sub Ricerca_FiltraEScegliePerInvioDoppioClicEOK()
        Dim Cartella As String = ArchivioDiTre()
        SuUi(Sub()
                 ' The answer filters through txtTrova, and a single item for BIA shows the match
                 ' ignores case.
                 Quando(Of Ricerca.Dipendenti)(Sub(Dialogo)
                                                   Leggi(Of TextBox)(Dialogo, "txtTrova").Text = "BIA"
                                                   Assert.Equal(1, Leggi(Of ListView)(Dialogo, "lstDipendenti").Items.Count)
                                                   ' Enter on the dialog picks the one listed employee.
                                                   Chiama(Dialogo, "OnKeyDown", New KeyEventArgs(Keys.Enter))
                                               End Sub)
                 Dim Modulo As Anagrafica = ApriAnagrafica(Cartella)
                 Assert.Equal("Bianchi", Testo(Modulo, "txtCognome"))
                 Assert.Equal("2", Testo(Modulo, "txtCodice"))
                 ' The suggestions hold the saved values after the restart.
                 Assert.Contains("Metalmeccanico", Leggi(Of ComboBox)(Modulo, "cmbContrattoDescrizione").Items.Cast(Of String))
                 Assert.Contains("Alfa", Leggi(Of ComboBox)(Modulo, "cmbSquadra").Items.Cast(Of String))
                 Assert.Contains("Operaio", Leggi(Of ComboBox)(Modulo, "cmbQualifica").Items.Cast(Of String))

                 ' Lower-case luca finds Luca, and a double click on the list chooses him.
                 Quando(Of Ricerca.Dipendenti)(Sub(Dialogo)
                                                   Leggi(Of TextBox)(Dialogo, "txtTrova").Text = "luca"
                                                   Chiama(Leggi(Of ListView)(Dialogo, "lstDipendenti"), "OnDoubleClick", EventArgs.Empty)
                                               End Sub)
                 Premi(Modulo, "TROVA")
                 Assert.Equal("Verdi", Testo(Modulo, "txtCognome"))
                 Quando(Of Ricerca.Dipendenti)(AddressOf Conferma)
                 ' F6 opens the same search as TROVA.
                 Tasto(Modulo, Keys.F6)
                 Assert.Equal("Bianchi", Testo(Modulo, "txtCognome"))
                 ' After Yes to losing the edits, Annulla closes the register without asking again.
                 Scrivi(Modulo, "txtCognome", "Bianchini")
                 ' Yes answers the unsaved-changes prompt that TROVA shows before the search
                 ' opens.
                 Rispondi(DialogResult.Yes)
                 Quando(Of Ricerca.Dipendenti)(Sub(Dialogo) Clicca(Dialogo, "Annulla"))
                 Premi(Modulo, "TROVA")
                 Assert.True(Modulo.IsDisposed)
             End Sub)
    End Sub

    <Fact>
    Public Sub Modifiche_ChiedonoPrimaDiLasciareIlRecordEITastiFannoIlLavoroDeiBottoni()
        Dim Cartella As String = ArchivioDiTre()
        SuUi(Sub()
                 Quando(Of Ricerca.Dipendenti)(AddressOf Conferma)
                 Dim Modulo As Anagrafica = ApriAnagrafica(Cartella)
                 Scrivi(Modulo, "txtCognome", "Bianchini")
                 ' Each of the four ways off the edited record meets the unsaved-changes prompt,
                 ' and No keeps both the edit and the form.
                 For Each Azione As Action In New Action() {
                         Sub() Premi(Modulo, "NUOVO"),
                         Sub() Premi(Modulo, "SUCCESSIVO"),
                         Sub() Premi(Modulo, "TROVA"),
                         Sub() Modulo.Close()}
                     ' Each prompt dequeues one answer, so a fresh one is queued for every action.
                     Rispondi(DialogResult.No)
                     Azione()
                     Assert.Equal("Bianchini", Testo(Modulo, "txtCognome"))
                     Assert.False(Modulo.IsDisposed)
                 Next
                 ' Messaggi still holds all four prompts, since SuUi clears it only when it
                 ' starts.
                 Assert.Equal(4, Messaggi.Where(Function(m) m.StartsWith("Modifiche non salvate")).Count)

                 ' F4 abandons the edit, as ABBANDONA does.
                 Tasto(Modulo, Keys.F4)
                 Assert.Equal("Bianchi", Testo(Modulo, "txtCognome"))
                 Scrivi(Modulo, "txtNome", "Annalisa")
                 Tasto(Modulo, Keys.F3)
                 ' F3 saves, and the change is already in the in-memory archive row of code 2.
                 Assert.Equal("Annalisa", Leggi(Of Configurazioni.Dipendenti)(Modulo, "GestioneDipendenti").GetDipendenteRow(2)("Nome"))
                 ' F2 starts a new record, clearing the code and the fields.
                 Tasto(Modulo, Keys.F2)
                 Assert.Equal(String.Empty, Testo(Modulo, "txtCodice"))
                 Assert.Equal(String.Empty, Testo(Modulo, "txtNome"))
                 ' Leaving the blank new record asks nothing, as no answer is queued, and ULTIMO
                 ' lands on Verdi, code 3.
                 Premi(Modulo, "ULTIMO")
                 Rispondi(DialogResult.Yes)
                 Tasto(Modulo, Keys.F8)
                 Assert.Contains("Verdi Luca", Messaggi.Last)
                 ' GetDipendenteRow returns Nothing for a code no longer in the archive.
                 Assert.Null(Leggi(Of Configurazioni.Dipendenti)(Modulo, "GestioneDipendenti").GetDipendenteRow(3))
             End Sub)
    End Sub

    <Fact>
    Public Sub Archivio_NumeroLiberoDoppioniOrdineERilettura()
        Dim Cartella As String = ArchivioDiTre()
        ' This uses the archive class directly, without forms, on the folder written by
        ' ArchivioDiTre.
        Dim Archivio As New Configurazioni.Dipendenti With {.ConfigurazioniSoftware = New Configurazioni.ConfigurazioniSoftware(Cartella)}
        Assert.Equal(3, Archivio.dtArchivio.Rows.Count)
        ' With Bianchi renumbered to 7 in memory, GetFreeNumber gives 8, one past the highest
        ' code, not a gap such as 2.
        Archivio.GetDipendenteRow(2)("Codice") = 7
        Assert.Equal(8, Archivio.GetFreeNumber)
        ' The lookup trims and ignores case. A miss still returns an employee, with Codice 0.
        Assert.Equal(1, Archivio.GetDipendente_ByCognomeNome(" ROSSI ", "mario").Codice)
        Assert.Equal(0, Archivio.GetDipendente_ByCognomeNome("Rossi", "Luca").Codice)
        Assert.Equal({"Bianchi", "Rossi", "Verdi"}, Archivio.Load("Cognome").Select(Function(d) d.Cognome))
        ' Load takes a sort expression: types 2, 1 and 0 in descending order give Verdi, Bianchi,
        ' Rossi.
        Assert.Equal({"Verdi", "Bianchi", "Rossi"}, Archivio.Load("TipoAssunzione DESC, Cognome").Select(Function(d) d.Cognome))
        ' An empty sort keeps table order, with the renumbered code 7 in the second row.
        Assert.Equal({1, 7, 3}, Archivio.Load("").Select(Function(d) d.Codice))
        Archivio.SaveTable()
        ' A new instance reads the saved file, so code 7 and the Date type of DataAssunzione are
        ' checked after a round trip.
        Dim Riletto As New Configurazioni.Dipendenti With {.ConfigurazioniSoftware = New Configurazioni.ConfigurazioniSoftware(Cartella)}
        Assert.Equal("Bianchi Anna", Riletto.GetDipendenteRow(7)("Cognome") & " " & Riletto.GetDipendenteRow(7)("Nome"))
        Assert.Equal(GetType(Date), Riletto.dtArchivio.Columns("DataAssunzione").DataType)
        ' A fresh copy of the shipped data holds no employees.
        Assert.Equal(0, New Configurazioni.Dipendenti With {.ConfigurazioniSoftware = New Configurazioni.ConfigurazioniSoftware(NuovaCartellaDati())}.dtArchivio.Rows.Count)
    End Sub
End Class
