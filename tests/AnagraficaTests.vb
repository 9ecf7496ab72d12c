Imports Xunit

''' <summary>
''' The record jobs of the register: new, save, abandon, delete, navigation, search, and the
''' guards around them.
''' </summary>
Public Class AnagraficaTests

    <Fact>
    Public Sub Salva_DaiCodiciInOrdineERifiutaIDoppioni()
        Dim Cartella As String = NuovaCartellaDati()
        SuUi(Sub()
                 Dim Modulo As Anagrafica = ApriAnagrafica(Cartella)
                 Assert.Equal("1", Inserisci(Modulo, "Rossi", "Mario", 0, "txtIndirizzo", "Via Roma 1", "txtTelefono", "0511234", "txtMail", "mario@rossi.it", "txtMatricola", "M01", "txtLivello", "3", "cmbQualifica", "Operaio", "cmbContrattoDescrizione", "Metalmeccanico", "cmbSquadra", "Alfa", "txtNote", "Primo"))
                 Assert.Equal("2", Inserisci(Modulo, "Bianchi", "Anna", 1, "txtAutorizzazioneSubAppalto", "AUT-7"))
                 Rispondi(DialogResult.OK)
                 Assert.Equal(String.Empty, Inserisci(Modulo, " rossi", "MARIO ", 2))
                 Assert.Contains("Rossi Mario", Messaggi.Last)
             End Sub)
        Dim Archivio As New DataTable
        Archivio.ReadXml(IO.Path.Combine(Cartella, "Dipendenti.xml"))
        Assert.Equal(2, Archivio.Rows.Count)
        Assert.Equal("AUT-7", Archivio.Rows(1)("AutorizzazioneSubAppalto"))
        Assert.Equal("M01", Archivio.Rows(0)("Matricola"))
    End Sub

    <Fact>
    Public Sub Navigazione_AbbandonaEdElimina()
        Dim Cartella As String = NuovaCartellaDati()
        SuUi(Sub()
                 Dim Modulo As Anagrafica = ApriAnagrafica(Cartella)
                 Inserisci(Modulo, "Rossi", "Mario", 0, "txtMatricola", "M01", "cmbQualifica", "Operaio")
                 Inserisci(Modulo, "Bianchi", "Anna", 1, "txtAutorizzazioneSubAppalto", "AUT-7")
                 Inserisci(Modulo, "Verdi", "Luca", 3, "txtGeneralitaCommittente", "Ditta Srl")

                 Premi(Modulo, "PRIMO")
                 Assert.Equal("Rossi", Testo(Modulo, "txtCognome"))
                 Assert.Equal("M01", Testo(Modulo, "txtMatricola"))
                 Assert.Equal("Operaio", Testo(Modulo, "cmbQualifica"))
                 Assert.True(Leggi(Of Control)(Modulo, "txtMatricola").Visible)
                 Premi(Modulo, "SUCCESSIVO")
                 Assert.Equal("AUT-7", Testo(Modulo, "txtAutorizzazioneSubAppalto"))
                 Assert.True(Leggi(Of Control)(Modulo, "txtAutorizzazioneSubAppalto").Visible)
                 Assert.False(Leggi(Of Control)(Modulo, "txtMatricola").Visible)
                 Premi(Modulo, "ULTIMO")
                 Assert.Equal("Ditta Srl", Testo(Modulo, "txtGeneralitaCommittente"))
                 Premi(Modulo, "PRECEDENTE")
                 Assert.Equal("Bianchi", Testo(Modulo, "txtCognome"))

                 Scrivi(Modulo, "txtCognome", "Bianchini")
                 Premi(Modulo, "ABBANDONA")
                 Assert.Equal("Bianchi", Testo(Modulo, "txtCognome"))

                 Rispondi(DialogResult.Yes)
                 Premi(Modulo, "ELIMINA")
                 Assert.Contains("Bianchi Anna", Messaggi.Last)
                 Assert.Equal("Rossi", Testo(Modulo, "txtCognome"))
                 Premi(Modulo, "ULTIMO")
                 Premi(Modulo, "PRECEDENTE")
                 Assert.Equal("Rossi", Testo(Modulo, "txtCognome"))
             End Sub)
        Dim Archivio As New DataTable
        Archivio.ReadXml(IO.Path.Combine(Cartella, "Dipendenti.xml"))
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
                 Chiama(Leggi(Of LinkLabel)(Modulo, "lnkNoDataLicenziamento"), "OnLinkClicked", New LinkLabelLinkClickedEventArgs(Nothing))
                 Premi(Modulo, "SALVA")
                 Inserisci(Modulo, "Bianchi", "Anna", 0)
                 Leggi(Of DateTimePicker)(Modulo, "txtDataLicenziamento").Value = New Date(2024, 6, 30)
                 Premi(Modulo, "SALVA")
                 Modulo.Close()

                 Quando(Of Ricerca.Dipendenti)(AddressOf Conferma)
                 Modulo = ApriAnagrafica(Cartella)
                 Dim Fine As Configurazioni.MyDateBox = Leggi(Of Configurazioni.MyDateBox)(Modulo, "txtDataLicenziamento")
                 Assert.Equal("Bianchi", Testo(Modulo, "txtCognome"))
                 Assert.Equal(New Date(2024, 6, 30), Fine.Value.Date)
                 Assert.NotEqual(Fine.NoDataValue, Fine.Text)
                 Premi(Modulo, "PRIMO")
                 Assert.Equal("Rossi", Testo(Modulo, "txtCognome"))
                 Assert.Equal(Fine.NoDataValue, Fine.Text)
             End Sub)
    End Sub
End Class
