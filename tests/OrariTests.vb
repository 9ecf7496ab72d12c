' Tests of standard hours, residual hours, hourly costs and reminders, driven through the register
' form and its period and cost dialogs as a user would. The tests also call the Configurazioni
' storage classes directly, either to seed data or to check what was written. Dati seeds job
' orders with dates relative to today, so whether they are enabled does not depend on the day the
' tests run. Digita types into grid cells through the editing control's key handling, so the
' grid's own character filtering runs. Bottone clicks the button column bound to a named form
' field. Riapri also moves to the first record, so the checks after it read the saved data.
Imports Xunit
Imports Configurazioni
Imports C1.Win.C1TrueDBGrid

''' <summary>
''' Standard hours, residual hours, hourly costs and reminders, with the shipped hour configurations
''' and job orders Nord (hours 1, 2) and Sud (hour 1) enabled today, Chiusa closed.
''' </summary>
Public Class OrariTests
    ''' <summary>
    ''' Read once when the class loads, and used to build dates relative to the current year; the
    ''' residual-hour test prints years as offsets from it.
    ''' </summary>
    Private Shared ReadOnly Anno As Integer = Today.Year

    Private Shared Function Dati() As String
        Dim Cartella = NuovaCartellaDati()
        Dim T As New DataTable("Commesse")
        For Each C As String In {"Codice", "Descrizione", "DataInizio", "DataFine", "OrariValidi"}
            ' Fields starting with Data are dates, Codice is an integer, and everything else is
            ' text.
            T.Columns.Add(C, If(C.StartsWith("Data"), GetType(Date), If(C = "Codice", GetType(Integer), GetType(String))))
        Next
        ' DBNull as DataFine leaves Nord without an end date.
        T.Rows.Add(1, "Nord", Today.AddYears(-1), DBNull.Value, "1;2")
        T.Rows.Add(2, "Sud", Today, Today.AddYears(1), "1")
        T.Rows.Add(3, "Chiusa", Today.AddYears(-3), Today.AddYears(-2), "1;2")
        ' WriteSchema keeps the column types when the file is read back.
        T.WriteXml(IO.Path.Combine(Cartella, "Commesse.xml"), XmlWriteMode.WriteSchema)
        Return Cartella
    End Function

    ' Types into a cell as a user does, key by key.
    Private Shared Sub Digita(G As DataGridView, Riga As Integer, Campo As String, Valore As Object)
        G.CurrentCell = G(Indice(G, Campo), Riga)
        G.BeginEdit(True)
        ' Check box cells take no keystrokes, so the value is set on the editing cell and marked
        ' dirty so that EndEdit commits it.
        If TypeOf G.CurrentCell Is DataGridViewCheckBoxCell Then
            DirectCast(G.CurrentCell, IDataGridViewEditingCell).EditingCellFormattedValue = Valore
            G.NotifyCurrentCellDirty(True)
        Else
            ' Clearing first makes the typed characters replace the old value.
            G.EditingControl.Text = ""
            For Each Carattere As Char In Convert.ToString(Valore)
                Dim Tasto As New KeyPressEventArgs(Carattere)
                ' OnKeyPress is protected, so it is invoked through Chiama; a character the
                ' handler marks as Handled is dropped, so typing "2a" leaves "2".
                Chiama(G.EditingControl, "OnKeyPress", Tasto)
                If Not Tasto.Handled Then G.EditingControl.Text &= Carattere
            Next
        End If
        G.EndEdit()
        ' Lets the messages raised by the commit run before the next step.
        Application.DoEvents()
    End Sub

    Private Shared Function Indice(G As DataGridView, Campo As String) As Integer
        ' Columns are found by the bound field, not by the header; First throws if no column is
        ' bound to Campo.
        Return G.Columns.Cast(Of DataGridViewColumn).First(Function(c) c.DataPropertyName = Campo).Index
    End Function

    Private Shared Function Cella(G As C1TrueDBGrid, Riga As Integer, Campo As String) As String
        ' Reads the formatted text, so an empty cell gives "".
        Return Convert.ToString(G.Grid(Indice(G.Grid, Campo), Riga).FormattedValue)
    End Function

    Private Shared Sub Bottone(G As C1TrueDBGrid, Riga As Integer, Modulo As Form, Colonna As String)
        Dim C As Object = Leggi(Modulo, Colonna)
        ' Each grid column keeps its C1DisplayColumn in Tag, and the match is made by reference to
        ' the form field named Colonna.
        Dim i As Integer = G.Grid.Columns.Cast(Of DataGridViewColumn).First(Function(x) DirectCast(x.Tag, C1DisplayColumn).DataColumn Is C).Index
        Chiama(G.Grid, "OnCellClick", New DataGridViewCellEventArgs(i, Riga))
        Application.DoEvents()
    End Sub

    Private Shared Function Gr(Modulo As Form, Nome As String) As MyDataGrid
        Return Leggi(Of MyDataGrid)(Modulo, Nome)
    End Function

    Private Shared Function Riapri(Modulo As Form, Cartella As String) As Anagrafica
        Modulo.Close()
        Quando(Of Ricerca.Dipendenti)(AddressOf Conferma)
        Dim Nuovo As Anagrafica = ApriAnagrafica(Cartella)
        ' Unlike the photo tests, this version also moves to the first record after reopening.
        Premi(Nuovo, "PRIMO")
        Return Nuovo
    End Function

    Private Shared Function Gestione(Of T As New)(Cartella As String) As T
        ' Through Object the property is set by late binding, so any T that has
        ' ConfigurazioniSoftware works, and a T without it fails only at run time.
        Dim G As Object = New T
        G.ConfigurazioniSoftware = New ConfigurazioniSoftware(Cartella)
        Return G
    End Function

    ' The period dialog: dates (Nothing keeps the shown one), every Numero units (0 = single
    ' period), days of Ferie, hours and minutes of Permessi; then Conferma.
    Private Shared Sub Periodo(D As Form, Dal As Date, Al As Date, Numero As Integer, Unita As Integer, ParamArray Valori() As Object)
        ' A Date equal to Nothing is the default date, so the date already shown is kept.
        If Dal <> Nothing Then Leggi(Of DateTimePicker)(D, "txtDataDa").Value = Dal
        If Al <> Nothing Then Leggi(Of DateTimePicker)(D, "txtDataA").Value = Al
        If Numero > 0 Then
            Leggi(Of ComboBox)(D, "cmbTipoInserimento").SelectedValue = 1
            Dim Ripetizioni As Control = Leggi(Of Control)(D, "txtRipetizioniNumero")
            ' 0 is below the minimum of 1: on leaving the box the text it had comes back.
            Chiama(Ripetizioni, "OnEnter", EventArgs.Empty)
            Ripetizioni.Text = "0"
            Chiama(Ripetizioni, "OnValidating", New ComponentModel.CancelEventArgs)
            Assert.NotEqual("0", Ripetizioni.Text)
            Ripetizioni.Text = Numero.ToString
            Leggi(Of ComboBox)(D, "cmbRipetizioniTempo").SelectedValue = Unita
        End If
        ' Exactly three values are expected: the days, hours and minutes of row 0.
        For i As Integer = 0 To 2
            Digita(Gr(D, "gridOrari").Grid, 0, {"Giorni_0", "Ore_1", "Minuti_1"}(i), Valori(i))
        Next
        Conferma(D)
    End Sub

    ' The cost dialog: start date, job order (0 = general), field/value pairs; then Conferma.
    Private Shared Sub Costi(D As Form, Dal As Date, Commessa As Integer, ParamArray Valori() As Object)
        Leggi(Of DateTimePicker)(D, "txtDataDa").Value = Dal
        If Commessa > 0 Then
            Leggi(Of ComboBox)(D, "cmbTipoInserimento").SelectedValue = 1
            Leggi(Of ComboBox)(D, "cmbCommesse").SelectedValue = Commessa
        End If
        ' Valori holds field/value pairs; stepping by 2 up to Length − 2 skips an odd trailing
        ' value.
        For i As Integer = 0 To Valori.Length - 2 Step 2
            Digita(Gr(D, "gridOrari").Grid, 0, Valori(i), Valori(i + 1))
        Next
        Conferma(D)
    End Sub

    Private Shared Function Ore(O As OrarioStandardClass) As String
        Return String.Join(" ", O.CommessaCodice, O.CodiceOrario, O.Giorno, O.Ore, O.Minuti)
    End Function

    <Fact>
    Public Sub OreStandard_SalvateRitrovateDopoNavigazioneERiavvio_TolteColDipendente()
        Dim Cartella = Dati()
        SuUi(Sub()
            Dim Modulo = ApriAnagrafica(Cartella)
            Dim G = Gr(Modulo, "gridOreStandard")
            ' Chiusa brings no columns, Nord two hour codes and Sud one; the newlines in the
            ' captions are replaced with | so they can be compared.
            Assert.Equal({"Giorno", "Nord|Ordinarie", "Nord|Straordinarie", "Sud|Ordinarie"}, G.Splits.Select(Function(s) s.Caption.Replace(Environment.NewLine, "|")).ToArray)
            Assert.Equal(7, G.RowCount)
            Inserisci(Modulo, "Rossi", "Mario", 0)
            Digita(G.Grid, 0, "Ore_1_1", 8)
            Digita(G.Grid, 0, "Minuti_1_1", 30)
            Digita(G.Grid, 1, "Ore_2_1", 4)
            ' A value past the limits is refused, a letter is not even typed.
            Digita(G.Grid, 0, "Minuti_1_1", 75)
            Digita(G.Grid, 3, "Ore_1_1", "2a")
            Premi(Modulo, "SALVA")
            Inserisci(Modulo, "Bianchi", "Anna", 0)
            Assert.Equal("", Cella(G, 0, "Ore_1_1"))
            Premi(Modulo, "PRIMO")
            ' The 30 is kept, because the 75 typed afterwards was refused.
            Assert.Equal("30", Cella(G, 0, "Minuti_1_1"))
            Digita(G.Grid, 1, "Ore_2_1", "")
            Premi(Modulo, "SALVA")
            Modulo = Riapri(Modulo, Cartella)
            G = Gr(Modulo, "gridOreStandard")
            ' Values after reopening: 8 and 30 as typed, the cleared cell empty, and "2" left from
            ' "2a".
            Assert.Equal({"8", "30", "", "2"}, {Cella(G, 0, "Ore_1_1"), Cella(G, 0, "Minuti_1_1"), Cella(G, 1, "Ore_2_1"), Cella(G, 3, "Ore_1_1")})
            Rispondi(DialogResult.Yes)
            Premi(Modulo, "ELIMINA")
        End Sub)
        ' Deleting the employee also removed his standard hours.
        Assert.Empty(Gestione(Of Configurazioni.Dipendenti)(Cartella).LoadOreStandard(1, 0))
    End Sub

    Private Shared Sub Residui(D As OrariResidui)
        Dim G = Gr(D, "gridGestione")
        ' The first period covers the whole year (Numero 0, a single period) with 10 days and 20
        ' hours 30 minutes; the second covers next year, repeated every 1 of unit 1.
        Quando(Of OrarioResiduoGestione)(Sub(p) Periodo(p, New Date(Anno, 1, 1), New Date(Anno, 12, 31), 0, 0, 10, 20, 30))
        Clicca(D, "Nuovo")
        Quando(Of OrarioResiduoGestione)(Sub(p) Periodo(p, New Date(Anno + 1, 1, 1), New Date(Anno + 1, 12, 31), 1, 1, 2, 5, 0))
        Clicca(D, "Nuovo")
        ' One yearly row plus twelve monthly rows of next year make 13.
        Assert.Equal(13, G.RowCount)
        Quando(Of OrarioResiduoGestione)(Sub(p) Periodo(p, Nothing, Nothing, 0, 0, 3, 5, 0))
        ' Nothing for both dates keeps row 2's dates and changes only its days to 3.
        Bottone(G, 2, D, "gridGestione_colEdit")
        Rispondi(DialogResult.Yes)
        ' Deleting row 3 leaves 12 rows, and row 2 shows the edited 3 days.
        Bottone(G, 3, D, "gridGestione_colDelete")
        Assert.Equal({"12", "3"}, {G.RowCount.ToString, Cella(G, 2, "Giorni_0")})
        Conferma(D)
    End Sub

    Private Shared Sub ResiduiAnnullati(D As OrariResidui)
        Rispondi(DialogResult.Yes)
        ' A row is deleted and then Annulla is clicked, so the saved residuals are kept.
        Bottone(Gr(D, "gridGestione"), 0, D, "gridGestione_colDelete")
        Rispondi(DialogResult.Yes)
        Clicca(D, "Annulla")
    End Sub

    <Fact>
    Public Sub OrariResidui_UnicoEMensili_ModificaEliminazione_ConfermaTieneAnnullaScarta()
        Dim Cartella = Dati()
        SuUi(Sub()
            Dim Modulo = ApriAnagrafica(Cartella)
            Inserisci(Modulo, "Rossi", "Mario", 0)
            Quando(Of OrariResidui)(AddressOf Residui)
            Clic(Leggi(Of Button)(Modulo, "btnOreResidui"))
            Premi(Modulo, "SALVA")
            Quando(Of OrariResidui)(AddressOf ResiduiAnnullati)
            Clic(Leggi(Of Button)(Modulo, "btnOreResidui"))
            Premi(Modulo, "SALVA")
            Modulo = Riapri(Modulo, Cartella)
            Dim Lista = Leggi(Of List(Of OrarioResiduoClass))(Modulo, "OrariResiduiList").OrderBy(Function(r) r.DataDa).ThenBy(Function(r) r.OrarioCodice).ToList
            ' Each of the 12 periods stores two records, one for code 3 and one for code 4, which
            ' makes 24.
            Assert.Equal(24, Lista.Count)
            ' The days go under code 3 and the hours and minutes under code 4; row 2 (February)
            ' shows the edited 3 days, and the deleted March is skipped, so the next entry is
            ' April (4/1).
            Assert.Equal({"1/0 3 10 0 0", "1/0 4 0 20 30", "1/1 3 2 0 0", "1/1 4 0 5 0", "2/1 3 3 0 0", "2/1 4 0 5 0", "4/1 3 2 0 0"},
                         Lista.Take(7).Select(Function(r) String.Join(" ", r.DataDa.Month & "/" & (r.DataDa.Year - Anno), r.OrarioCodice, r.Giorni, r.Ore, r.Minuti)).ToArray)
        End Sub)
    End Sub

    Private Shared Sub NuoviCosti(D As CostiRicavi)
        Dim G = Gr(D, "gridGestione")
        ' Fixed dates: general costs from 1 January 2026, Sud (2) from 1 June 2026, and a general
        ' Costo_4 from 2027.
        Quando(Of CostoRicavoGestione)(Sub(p) Costi(p, #1/1/2026#, 0, "Costo_1", 20.5, "Ricavo_1", 30, "Costo_2", 25, "Ricavo_2", 40))
        Clicca(D, "Nuovo")
        Quando(Of CostoRicavoGestione)(Sub(p) Costi(p, #6/1/2026#, 2, "Costo_1", 18, "Ricavo_1", 28, "Costo_3", 15, "Ricavo_3", 22.75))
        Clicca(D, "Nuovo")
        Quando(Of CostoRicavoGestione)(Sub(p) Costi(p, #1/1/2027#, 0, "Costo_4", 5))
        Clicca(D, "Nuovo")
        ' The grid lists the Sud row first.
        Assert.Equal("Sud", Cella(G, 0, "Commessa"))
        Quando(Of CostoRicavoGestione)(Sub(p) Costi(p, #1/1/2026#, 0, "Costo_1", 21))
        ' Row 1 is edited so the general 2026 Costo_1 becomes 21; then row 2, the 2027 row, is
        ' deleted, leaving 2 rows.
        Bottone(G, 1, D, "gridGestione_colEdit")
        Rispondi(DialogResult.Yes)
        Bottone(G, 2, D, "gridGestione_colDelete")
        Assert.Equal(2, G.RowCount)
        Conferma(D)
    End Sub

    <Fact>
    Public Sub CostiRicavi_GeneraleEPerCommessa_ModificaEliminazione_RitrovatiDopoIlRiavvio()
        Dim Cartella = Dati()
        SuUi(Sub()
            Dim Modulo = ApriAnagrafica(Cartella)
            Inserisci(Modulo, "Rossi", "Mario", 0)
            Quando(Of CostiRicavi)(AddressOf NuoviCosti)
            Clic(Leggi(Of Button)(Modulo, "btnOreImporti"))
            Premi(Modulo, "SALVA")
            Modulo = Riapri(Modulo, Cartella)
            ' A row deleted, then Annulla: the saved costs stay as they were.
            Quando(Of CostiRicavi)(Sub(D)
                Rispondi(DialogResult.Yes)
                Bottone(Gr(D, "gridGestione"), 0, D, "gridGestione_colDelete")
                Clicca(D, "Annulla")
            End Sub)
            Clic(Leggi(Of Button)(Modulo, "btnOreImporti"))
            Premi(Modulo, "SALVA")
            Modulo = Riapri(Modulo, Cartella)
            Dim Righe = Leggi(Of DataTable)(Modulo, "dtCostiRicavi")
            ' General costs show as "Tutte le commesse" and missing values as empty; commas are
            ' replaced with dots so the decimals compare the same in any culture.
            Assert.Equal({"01.01.26 Tutte le commesse 21 30 25 40  ", "01.06.26 Sud 18 28   15 22.75"}, Righe.Rows.Cast(Of DataRow).Select(Function(r) String.Join(" ", CDate(r("DataDa")).ToString("dd.MM.yy"), r("Commessa"), r("Costo_1"), r("Ricavo_1"), r("Costo_2"), r("Ricavo_2"), r("Costo_3"), r("Ricavo_3")).Replace(",", ".")).ToArray)
        End Sub)
    End Sub

    <Fact>
    Public Sub Promemoria_DueRigheSalvate_UnaTolteColSuoBottone()
        Dim Cartella = Dati()
        SuUi(Sub()
            Dim Modulo = ApriAnagrafica(Cartella)
            Inserisci(Modulo, "Rossi", "Mario", 0)
            Dim G = Gr(Modulo, "gridScadenze").Grid
            ' Dates are typed in the short date format of the current culture so the cell can
            ' parse them.
            Digita(G, 0, "DataSegnalazione", #3/15/2027#.ToShortDateString)
            Digita(G, 0, "Nota", "Visita medica")
            Digita(G, 1, "DataSegnalazione", #4/20/2027#.ToShortDateString)
            Digita(G, 1, "Nota", "Rinnovo patente")
            ' Unchecks the reminder flag on the second row.
            Digita(G, 1, "DaSegnalare", False)
            ' A date the cell can't take is dropped, and SALVA goes on.
            Digita(G, 2, "DataSegnalazione", "xx")
            Premi(Modulo, "SALVA")
            Modulo = Riapri(Modulo, Cartella)
            Dim Righe = Gr(Modulo, "gridScadenze")
            Assert.Equal({"Visita medica True", "Rinnovo patente False"}, {Cella(Righe, 0, "Nota") & " " & Cella(Righe, 0, "DaSegnalare"), Cella(Righe, 1, "Nota") & " " & Cella(Righe, 1, "DaSegnalare")})
            Rispondi(DialogResult.Yes)
            ' Deleting row 0 through its button leaves one row, the second reminder.
            Bottone(Righe, 0, Modulo, "gridScadenze_colDeleteRow")
            Assert.Equal(1, Righe.RowCount)
            Premi(Modulo, "SALVA")
            Modulo = Riapri(Modulo, Cartella)
            Assert.Equal({"1", "Rinnovo patente"}, {Gr(Modulo, "gridScadenze").RowCount.ToString, Cella(Gr(Modulo, "gridScadenze"), 0, "Nota")})
        End Sub)
        ' With no hour configuration that gives the hours grid columns, the employee shown still
        ' brings his reminders and residual hours, and SALVA keeps them.
        Dim Configurazione As String = IO.Path.Combine(Cartella, "OrariConfigurazione.xml")
        ' The existing comment applies: every HasDefault true in the shipped file becomes false.
        IO.File.WriteAllText(Configurazione, IO.File.ReadAllText(Configurazione).Replace("<HasDefault>true", "<HasDefault>false"))
        ' A residual is saved directly for employee 1 before the form is opened.
        Gestione(Of Configurazioni.Dipendenti)(Cartella).SaveOrariResidui(1, New List(Of OrarioResiduoClass) From {New OrarioResiduoClass With {.DataDa = #1/1/2027#, .DataA = #12/31/2027#, .OrarioCodice = 3, .Giorni = 4}})
        SuUi(Sub()
            Quando(Of Ricerca.Dipendenti)(AddressOf Conferma)
            Dim Modulo = ApriAnagrafica(Cartella)
            Assert.Equal("Rinnovo patente", Cella(Gr(Modulo, "gridScadenze"), 0, "Nota"))
            Premi(Modulo, "SALVA")
        End Sub)
        ' After SALVA the residual saved directly is still there, alone.
        Assert.Single(Gestione(Of Configurazioni.Dipendenti)(Cartella).LoadOrariResidui(1))
    End Sub

    <Fact>
    Public Sub Periodi_RipetutiSoloSeFinisconoEntroLaFine_UnResiduoPerOrario()
        Dim Cartella = NuovaCartellaDati()
        Dim Periodi As New List(Of String)
        Dim Residui As List(Of OrarioResiduoClass) = Nothing
        SuUi(Sub()
            Dim Impostazioni As New ConfigurazioniSoftware(Cartella)
            Dim Orari = New OrariConfigurazione With {.ConfigurazioniSoftware = Impostazioni}.Load("", True, False, False, False)
            ' Each case is {from, to, count, unit}: quarterly periods fit three times up to 30
            ' November, because a fourth ending on 31 December would pass the end; 10-day periods
            ' in February fit twice, because the third would end in March.
            For Each Caso In {({#1/1/2024#, #11/30/2024#, 3, 1}), ({#2/1/2024#, #2/29/2024#, 10, 0})}
                ' The dialog starts with a single empty residual.
                Dim F As New OrarioResiduoGestione With {.ConfigurazioniSoftware = Impostazioni, .OrariConfiguratiInArchivio = Orari, .RowResidui = New List(Of OrarioResiduoClass) From {New OrarioResiduoClass}}
                Quando(Of OrarioResiduoGestione)(Sub(p) Periodo(p, Caso(0), Caso(1), Caso(2), Caso(3), 1.5, 7, 45))
                F.ShowDialog()
                ' RowResiduiList is keyed by period number; the start date comes from the first
                ' entry of each period and the end date from the second.
                Periodi.Add(String.Join(" ", F.RowResiduiList.Select(Function(kv) kv.Key & ":" & kv.Value(0).DataDa.ToString("dd.MM") & "-" & kv.Value(1).DataA.ToString("dd.MM"))))
                ' Keeps the residuals of period 2 of the last case.
                Residui = F.RowResiduiList(2)
            Next
        End Sub)
        Assert.Equal({"1:01.01-31.03 2:01.04-30.06 3:01.07-30.09", "1:01.02-10.02 2:11.02-20.02"}, Periodi.ToArray)
        ' Multiplying Giorni by 10 turns 1.5 into 15, so no decimal separator is printed; the days
        ' go under code 3 and the hours and minutes under code 4.
        Assert.Equal({"3 15 0 0", "4 0 7 45"}, Residui.Select(Function(r) String.Join(" ", r.OrarioCodice, r.Giorni * 10, r.Ore, r.Minuti)).ToArray)
        ' A yearly repetition from 1 July to 31 December gives no period: OK does nothing and the
        ' balances handed in stay. In the list, a balance of a schedule with no residual (2) takes
        ' no other schedule's columns.
        Dim Tenuti As New List(Of OrarioResiduoClass) From {New OrarioResiduoClass With {.DataDa = #7/1/2024#, .DataA = #12/31/2024#, .OrarioCodice = 3, .Giorni = 4},
                                                            New OrarioResiduoClass With {.DataDa = #7/1/2024#, .DataA = #12/31/2024#, .OrarioCodice = 2, .Ore = 9}}
        Dim Esiti As New List(Of String)
        SuUi(Sub()
            Dim Impostazioni As New ConfigurazioniSoftware(Cartella)
            Dim Orari = New OrariConfigurazione With {.ConfigurazioniSoftware = Impostazioni}.Load("", True, False, False, False)
            Dim F As New OrarioResiduoGestione With {.ConfigurazioniSoftware = Impostazioni, .OrariConfiguratiInArchivio = Orari, .RowResidui = Tenuti}
            Quando(Of OrarioResiduoGestione)(Sub(p)
                                                 ' Yearly (unit 2) from 1 July to 31 December gives
                                                 ' no period, so the dialog is still open after
                                                 ' Conferma and Annulla closes it.
                                                 Periodo(p, Nothing, Nothing, 1, 2, 1, 0, 0)
                                                 Clicca(p, "Annulla")
                                             End Sub)
            F.ShowDialog()
            ' Nothing was saved, and both balances handed in are still there.
            Esiti.Add(F.HasSaved & " " & Tenuti.Count)
            Quando(Of OrariResidui)(Sub(d)
                                        ' Giorni_0 shows the 4 days of code 3, and not the 9 hours
                                        ' of code 2.
                                        Esiti.Add(Cella(Gr(d, "gridGestione"), 0, "Giorni_0"))
                                        Clicca(d, "Annulla")
                                    End Sub)
            Dim Elenco As New OrariResidui With {.ConfigurazioniSoftware = Impostazioni, .OrariConfiguratiInArchivio = Orari, .OrariResiduiList = Tenuti}
            Elenco.ShowDialog()
        End Sub)
        Assert.Equal({"False 2", "4"}, Esiti.ToArray)
    End Sub

    Private Shared Function Cr(Dipendente As Integer, ID As Integer, Dal As Date, Orario As Integer, Costo As Double, Ricavo As Double) As CostoRicavoClass
        ' Builds a cost row for one hour code (OrarioID) of a cost record (ID) with its start
        ' date.
        Return New CostoRicavoClass With {.DipendenteID = Dipendente, .ID = ID, .DataDa = Dal, .OrarioID = Orario, .Costo = Costo, .Ricavo = Ricavo}
    End Function

    <Fact>
    Public Sub CostiRicavi_UnaRigaPerIDEData_SalvataggioSostituisceOEliminaIlSoloID()
        Dim Cartella = NuovaCartellaDati()
        Dim Costi As Configurazioni.CostiRicavi = Gestione(Of Configurazioni.CostiRicavi)(Cartella)
        SuUi(Sub()
            Dim Modulo = ApriAnagrafica(Cartella)
            Inserisci(Modulo, "Rossi", "Mario", 0)
            ' Saved directly while Rossi (employee 1) is shown: ID 5 has two hour codes and IDs 6
            ' and 7 one each, while the row for employee 2 should be left untouched.
            Costi.Save(New List(Of CostoRicavoClass) From {Cr(1, 5, #1/1/2026#, 1, 10, 15), Cr(1, 5, #1/1/2026#, 2, 12, 0), Cr(1, 6, #1/1/2026#, 1, 8, 9), Cr(1, 7, #2/1/2026#, 4, 0, 7), Cr(2, 5, #1/1/2026#, 1, 99, 99)})
            Premi(Modulo, "ABBANDONA")
            Dim Righe = Leggi(Of DataTable)(Modulo, "dtCostiRicavi")
            ' There is one grid row for each ID and date, with the costs of each hour code in its
            ' own columns.
            Assert.Equal({"5 10 15 12 0", "6 8 9  ", "7    "}, Righe.Rows.Cast(Of DataRow).Select(Function(r) String.Join(" ", r("ID"), r("Costo_1"), r("Ricavo_1"), r("Costo_2"), r("Ricavo_2"))).ToArray)
            ' Clearing Costo_2 of ID 5 leaves only its hour 1, and Elimina on ID 6 removes that
            ' record.
            Righe.Rows(0)("Costo_2") = DBNull.Value
            Righe.Rows(1)("Elimina") = True
            Premi(Modulo, "SALVA")
        End Sub)
        ' Only IDs 5 and 7 of employee 1 are left.
        Assert.Equal({"5 1 10 15", "7 4 0 7"}, Costi.GetCostiRicavi_ForDipendente(1, Nothing).Select(Function(c) String.Join(" ", c.ID, c.OrarioID, c.Costo, c.Ricavo)).ToArray)
        Assert.Equal(99.0, Costi.GetCostiRicavi_ForDipendente(2, Nothing).Single.Costo)
    End Sub

    <Fact>
    Public Sub Promemoria_AggiornatiPerIDEDataCaricata()
        Dim Cartella = NuovaCartellaDati()
        Dim Promemoria As Appunti = Gestione(Of Appunti)(Cartella)
        Dim Nuovo As Func(Of Integer, Date, String, AppuntoClass) = Function(d, g, n) New AppuntoClass With {.DipendenteID = d, .DataSegnalazione = g, .Nota = n}
        ' Save numbers the records in order, giving A, B and C the IDs 1, 2 and 3, as the checks
        ' below expect.
        Promemoria.Save(New List(Of AppuntoClass) From {Nuovo(1, #3/1/2027#, "A"), Nuovo(1, #4/1/2027#, "B"), Nuovo(2, #3/1/2027#, "C")})
        SuUi(Sub()
            Dim Modulo = ApriAnagrafica(Cartella)
            Inserisci(Modulo, "Rossi", "Mario", 0)
            ' Moves reminder A from 1 March to 10 March.
            Digita(Gr(Modulo, "gridScadenze").Grid, 0, "DataSegnalazione", #3/10/2027#.ToShortDateString)
            Premi(Modulo, "SALVA")
        End Sub)
        ' A record whose date changed since it was loaded is left alone.
        Dim Vecchio As AppuntoClass = Nuovo(1, #6/1/2027#, "X")
        Vecchio.ID = 2
        Vecchio.DataSegnalazioneOld = #5/1/2027#
        Promemoria.Save(New List(Of AppuntoClass) From {Vecchio})
        ' B keeps 1 April, because the old date handed in did not match the stored one.
        Assert.Equal({"1 10.03 A", "2 01.04 B"}, Promemoria.LoadForDipendente(1).Select(Function(a) String.Join(" ", a.ID, a.DataSegnalazione.ToString("dd.MM"), a.Nota)).ToArray)
        Assert.Equal(3, Promemoria.LoadForDipendente(2).Single.ID)
    End Sub
End Class
