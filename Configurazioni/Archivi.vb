''' <summary>
''' Archives on disk: every archive is a DataTable kept as an XML file, with its schema, in the
''' data folder (ConfigurazioniSoftware.PercorsoDati). Shared by every manager below.
''' </summary>
Friend Module ArchivioXml

    ''' <summary>
    ''' Full path of an archive file in the data folder.
    ''' </summary>
    Friend Function PercorsoFile(ByVal Configurazione As ConfigurazioniSoftware, ByVal NomeFile As String) As String
        If Configurazione Is Nothing Then Return String.Empty
        Return Configurazione.PercorsoDati & NomeFile
    End Function

    ''' <summary>
    ''' The table stored in the file, or an empty one when the file is missing. The given columns
    ''' are added when the table lacks them (dates without time zone).
    ''' </summary>
    Friend Function Leggi(ByVal Percorso As String, ByVal ParamArray Colonne() As DataColumn) As DataTable
        Dim dt As New DataTable
        If IO.File.Exists(Percorso) Then
            dt.ReadXml(Percorso)
        Else
            dt.TableName = IO.Path.GetFileNameWithoutExtension(Percorso)
        End If
        For Each Colonna As DataColumn In Colonne
            If Not dt.Columns.Contains(Colonna.ColumnName) Then
                If Colonna.DataType Is GetType(Date) Then Colonna.DateTimeMode = DataSetDateTime.Unspecified
                dt.Columns.Add(Colonna)
            End If
        Next
        Return dt
    End Function

    ''' <summary>
    ''' Writes the table with its schema; a table without name is named after the file. Dates
    ''' are written without time zone, so they read back the same on any machine.
    ''' </summary>
    Friend Sub Scrivi(ByVal dt As DataTable, ByVal Percorso As String)
        If String.IsNullOrEmpty(dt.TableName) Then dt.TableName = IO.Path.GetFileNameWithoutExtension(Percorso)
        For Each Colonna As DataColumn In dt.Columns
            If Colonna.DataType Is GetType(Date) AndAlso Colonna.DateTimeMode = DataSetDateTime.UnspecifiedLocal Then Colonna.DateTimeMode = DataSetDateTime.Unspecified
        Next
        dt.WriteXml(Percorso, XmlWriteMode.WriteSchema)
    End Sub

    ''' <summary>
    ''' The rows of the table that are not deleted.
    ''' </summary>
    Friend Function Righe(ByVal dt As DataTable) As IEnumerable(Of DataRow)
        Return dt.Rows.Cast(Of DataRow).Where(Function(r) r.RowState <> DataRowState.Deleted)
    End Function

    ''' <summary>
    ''' Removes the rows matching the condition.
    ''' </summary>
    Friend Sub EliminaRighe(ByVal dt As DataTable, ByVal Condizione As Func(Of DataRow, Boolean))
        For Each Riga As DataRow In Righe(dt).Where(Condizione).ToList
            dt.Rows.Remove(Riga)
        Next
    End Sub

    ''' <summary>
    ''' View of the table sorted by the expression ("" = stored order); keys naming a column the
    ''' table lacks are left out.
    ''' </summary>
    Friend Function Ordina(ByVal dt As DataTable, ByVal Ordinamento As String) As DataView
        Dim Chiavi = If(Ordinamento, String.Empty).Split(","c).Select(Function(k) k.Trim).Where(Function(k) k.Length > 0 AndAlso dt.Columns.Contains(k.Split(" "c)(0)))
        Return New DataView(dt, String.Empty, String.Join(",", Chiavi), DataViewRowState.CurrentRows)
    End Function

    ''' <summary>
    ''' The field's value, Nothing when it is DBNull or the column is missing.
    ''' </summary>
    Friend Function Campo(ByVal Riga As DataRow, ByVal Colonna As String) As Object
        If Not Riga.Table.Columns.Contains(Colonna) OrElse Riga.IsNull(Colonna) Then Return Nothing
        Return Riga(Colonna)
    End Function

    Friend Function CampoTesto(ByVal Riga As DataRow, ByVal Colonna As String) As String
        Return Convert.ToString(Campo(Riga, Colonna))
    End Function

    Friend Function CampoIntero(ByVal Riga As DataRow, ByVal Colonna As String) As Integer
        Return CInt(Campo(Riga, Colonna))
    End Function

    Friend Function CampoNumero(ByVal Riga As DataRow, ByVal Colonna As String) As Double
        Return CDbl(Campo(Riga, Colonna))
    End Function

    Friend Function CampoData(ByVal Riga As DataRow, ByVal Colonna As String) As Date
        Return CDate(Campo(Riga, Colonna))
    End Function

    Friend Function CampoVero(ByVal Riga As DataRow, ByVal Colonna As String) As Boolean
        Return CBool(Campo(Riga, Colonna))
    End Function

End Module

''' <summary>
''' Employee archive (Dipendenti.xml) and the employee side tables: standard hours
''' (OreStandard.xml), residual hours (OrariResidui.xml) and attachments (Allegati.xml).
''' </summary>
Public Class Dipendenti

    Private _ConfigurazioniSoftware As ConfigurazioniSoftware

    ''' <summary>
    ''' Assigning it reads dtArchivio from FileArchivio.
    ''' </summary>
    Public Property ConfigurazioniSoftware As ConfigurazioniSoftware
        Get
            Return _ConfigurazioniSoftware
        End Get
        Set(ByVal value As ConfigurazioniSoftware)
            _ConfigurazioniSoftware = value
            dtArchivio = Leggi(FileArchivio)
        End Set
    End Property

    ''' <summary>
    ''' The in-memory archive: one row per employee. Without a file it is a table with no columns.
    ''' </summary>
    Public Property dtArchivio As New DataTable

    ''' <summary>
    ''' Full path of the archive file.
    ''' </summary>
    Public ReadOnly Property FileArchivio As String
        Get
            Return PercorsoFile(ConfigurazioniSoftware, "Dipendenti.xml")
        End Get
    End Property

    ''' <summary>
    ''' Employees of dtArchivio sorted by the expression ("" = stored order); the file is not read.
    ''' </summary>
    Public Function Load(ByVal Ordinamento As String) As List(Of DipendenteClass)
        Return (From r As DataRowView In Ordina(dtArchivio, Ordinamento) Select NuovoDipendente(r.Row)).ToList
    End Function

    ''' <summary>
    ''' Writes dtArchivio to FileArchivio.
    ''' </summary>
    Public Sub SaveTable()
        Scrivi(dtArchivio, FileArchivio)
    End Sub

    ''' <summary>
    ''' Highest Codice plus one; 1 for an empty archive.
    ''' </summary>
    Public Function GetFreeNumber() As Integer
        Return Righe(dtArchivio).Select(Function(r) CampoIntero(r, "Codice")).DefaultIfEmpty(0).Max + 1
    End Function

    ''' <summary>
    ''' The row of dtArchivio with that code, Nothing when absent.
    ''' </summary>
    Public Function GetDipendenteRow(ByVal Codice As Integer) As DataRow
        Return Righe(dtArchivio).FirstOrDefault(Function(r) CampoIntero(r, "Codice") = Codice)
    End Function

    ''' <summary>
    ''' The employee with that surname and name (trimmed, any case); Codice 0 when none.
    ''' </summary>
    Public Function GetDipendente_ByCognomeNome(ByVal Cognome As String, ByVal Nome As String) As DipendenteClass
        Dim Riga = Righe(dtArchivio).FirstOrDefault(Function(r) String.Equals(CampoTesto(r, "Cognome").Trim, If(Cognome, "").Trim, StringComparison.CurrentCultureIgnoreCase) AndAlso
                                                                 String.Equals(CampoTesto(r, "Nome").Trim, If(Nome, "").Trim, StringComparison.CurrentCultureIgnoreCase))
        If Riga Is Nothing Then Return New DipendenteClass
        Return NuovoDipendente(Riga)
    End Function

    ''' <summary>
    ''' Contract descriptions in use (the flag is ignored).
    ''' </summary>
    Public Function GetContrattiDescrizioni(ByVal Opzione As Boolean) As List(Of String)
        Return ValoriDistinti("ContrattoDescrizione")
    End Function

    ''' <summary>
    ''' Teams in use (the flag is ignored).
    ''' </summary>
    Public Function GetSquadre(ByVal Opzione As Boolean) As List(Of String)
        Return ValoriDistinti("Squadra")
    End Function

    ''' <summary>
    ''' Qualifications in use (the kind is ignored).
    ''' </summary>
    Public Function GetQualifiche(ByVal Tipo As ConnectionTypeClass) As List(Of String)
        Return ValoriDistinti("Qualifica")
    End Function

    ''' <summary>
    ''' Standard hours of the employee for that job order (0 = every job order), by day.
    ''' </summary>
    Public Function LoadOreStandard(ByVal Codice As Integer, ByVal Commessa As Integer) As List(Of OrarioStandardClass)
        Return (From r In Righe(LeggiOreStandard())
                Where CampoIntero(r, "DipendenteCodice") = Codice AndAlso (Commessa = 0 OrElse CampoIntero(r, "CommessaCodice") = Commessa)
                Select New OrarioStandardClass With {.DipendenteCodice = Codice, .CommessaCodice = CampoIntero(r, "CommessaCodice"),
                                                     .CodiceOrario = CampoIntero(r, "CodiceOrario"), .Giorno = CampoIntero(r, "Giorno"),
                                                     .Ore = CampoIntero(r, "Ore"), .Minuti = CampoIntero(r, "Minuti")}).OrderBy(Function(o) o.Giorno).ToList
    End Function

    ''' <summary>
    ''' Adds the entries to the stored standard hours.
    ''' </summary>
    Public Sub SaveOreStandard(ByVal Lista As List(Of OrarioStandardClass))
        Dim dt = LeggiOreStandard()
        For Each o As OrarioStandardClass In Lista
            With dt.Rows.Add()
                .Item("DipendenteCodice") = o.DipendenteCodice
                .Item("CommessaCodice") = o.CommessaCodice
                .Item("CodiceOrario") = o.CodiceOrario
                .Item("Giorno") = o.Giorno
                .Item("Ore") = o.Ore
                .Item("Minuti") = o.Minuti
            End With
        Next
        Scrivi(dt, PercorsoFile(ConfigurazioniSoftware, "OreStandard.xml"))
    End Sub

    ''' <summary>
    ''' Deletes the employee's standard hours for that job order (-1 = all).
    ''' </summary>
    Public Sub OreStandard_DeleteByParameter(ByVal Codice As Integer, ByVal Commessa As Integer)
        Dim dt = LeggiOreStandard()
        EliminaRighe(dt, Function(r) CampoIntero(r, "DipendenteCodice") = Codice AndAlso (Commessa = -1 OrElse CampoIntero(r, "CommessaCodice") = Commessa))
        Scrivi(dt, PercorsoFile(ConfigurazioniSoftware, "OreStandard.xml"))
    End Sub

    ''' <summary>
    ''' Residual hours of the employee, in stored order.
    ''' </summary>
    Public Function LoadOrariResidui(ByVal Codice As Integer) As List(Of OrarioResiduoClass)
        Return (From r In Righe(LeggiOrariResidui())
                Where CampoIntero(r, "DipendenteCodice") = Codice
                Select New OrarioResiduoClass With {.DataDa = CampoData(r, "DataDa"), .DataA = CampoData(r, "DataA"),
                                                    .OrarioCodice = CampoIntero(r, "OrarioCodice"), .Giorni = CampoNumero(r, "Giorni"),
                                                    .Ore = CampoIntero(r, "Ore"), .Minuti = CampoIntero(r, "Minuti")}).ToList
    End Function

    ''' <summary>
    ''' Replaces the employee's residual hours with the list.
    ''' </summary>
    Public Sub SaveOrariResidui(ByVal Codice As Integer, ByVal Lista As List(Of OrarioResiduoClass))
        Dim dt = LeggiOrariResidui()
        EliminaRighe(dt, Function(r) CampoIntero(r, "DipendenteCodice") = Codice)
        For Each o As OrarioResiduoClass In Lista
            With dt.Rows.Add()
                .Item("DipendenteCodice") = Codice
                .Item("DataDa") = o.DataDa
                .Item("DataA") = o.DataA
                .Item("OrarioCodice") = o.OrarioCodice
                .Item("Giorni") = o.Giorni
                .Item("Ore") = o.Ore
                .Item("Minuti") = o.Minuti
            End With
        Next
        Scrivi(dt, PercorsoFile(ConfigurazioniSoftware, "OrariResidui.xml"))
    End Sub

    Public Sub DeleteOrariResidui(ByVal Codice As Integer)
        SaveOrariResidui(Codice, New List(Of OrarioResiduoClass))
    End Sub

    ''' <summary>
    ''' Files attached to the employee, in stored order.
    ''' </summary>
    Public Function LoadAllegati(ByVal Codice As Integer) As List(Of AllegatoDipendenteClass)
        Return (From r In Righe(LeggiAllegati())
                Where CampoIntero(r, "DipendenteCodice") = Codice
                Select New AllegatoDipendenteClass With {.DipendenteCodice = Codice, .Percorso = CampoTesto(r, "Percorso"), .Descrizione = CampoTesto(r, "Descrizione")}).ToList
    End Function

    ''' <summary>
    ''' Replaces the employee's attachments with the list.
    ''' </summary>
    Public Sub SaveAllegati(ByVal Codice As Integer, ByVal Lista As List(Of AllegatoDipendenteClass))
        Dim dt = LeggiAllegati()
        EliminaRighe(dt, Function(r) CampoIntero(r, "DipendenteCodice") = Codice)
        For Each a As AllegatoDipendenteClass In Lista
            With dt.Rows.Add()
                .Item("DipendenteCodice") = Codice
                .Item("Percorso") = If(a.Percorso, "")
                .Item("Descrizione") = If(a.Descrizione, "")
            End With
        Next
        Scrivi(dt, PercorsoFile(ConfigurazioniSoftware, "Allegati.xml"))
    End Sub

    Public Sub DeleteAllegati(ByVal Codice As Integer)
        SaveAllegati(Codice, New List(Of AllegatoDipendenteClass))
    End Sub

    Private Shared Function NuovoDipendente(ByVal Riga As DataRow) As DipendenteClass
        Return New DipendenteClass With {.Codice = CampoIntero(Riga, "Codice"), .Cognome = CampoTesto(Riga, "Cognome"),
                                         .Nome = CampoTesto(Riga, "Nome"), .TipoAssunzione = CampoIntero(Riga, "TipoAssunzione")}
    End Function

    ''' <summary>
    ''' Distinct non-empty values of the archive column (any case), sorted.
    ''' </summary>
    Private Function ValoriDistinti(ByVal Colonna As String) As List(Of String)
        Return Righe(dtArchivio).Select(Function(r) CampoTesto(r, Colonna).Trim).Where(Function(v) v.Length > 0) _
            .Distinct(StringComparer.CurrentCultureIgnoreCase).OrderBy(Function(v) v, StringComparer.CurrentCultureIgnoreCase).ToList
    End Function

    Private Function LeggiOreStandard() As DataTable
        Return Leggi(PercorsoFile(ConfigurazioniSoftware, "OreStandard.xml"),
                     New DataColumn("DipendenteCodice", GetType(Integer)), New DataColumn("CommessaCodice", GetType(Integer)),
                     New DataColumn("CodiceOrario", GetType(Integer)), New DataColumn("Giorno", GetType(Integer)),
                     New DataColumn("Ore", GetType(Integer)), New DataColumn("Minuti", GetType(Integer)))
    End Function

    Private Function LeggiOrariResidui() As DataTable
        Return Leggi(PercorsoFile(ConfigurazioniSoftware, "OrariResidui.xml"),
                     New DataColumn("DipendenteCodice", GetType(Integer)), New DataColumn("DataDa", GetType(Date)),
                     New DataColumn("DataA", GetType(Date)), New DataColumn("OrarioCodice", GetType(Integer)),
                     New DataColumn("Giorni", GetType(Double)), New DataColumn("Ore", GetType(Integer)),
                     New DataColumn("Minuti", GetType(Integer)))
    End Function

    Private Function LeggiAllegati() As DataTable
        Return Leggi(PercorsoFile(ConfigurazioniSoftware, "Allegati.xml"),
                     New DataColumn("DipendenteCodice", GetType(Integer)), New DataColumn("Percorso", GetType(String)),
                     New DataColumn("Descrizione", GetType(String)))
    End Function

End Class

''' <summary>
''' Job orders (Commesse.xml), kept by another part of the program: read only.
''' </summary>
Public Class Commesse

    Public Property ConfigurazioniSoftware As ConfigurazioniSoftware

    ''' <summary>
    ''' Job orders sorted by the expression ("" = by Codice). With SoloAbilitate only those open on
    ''' the date: started on or before it and not ended before it. The other flags are ignored.
    ''' </summary>
    Public Function Load(ByVal Ordinamento As String, ByVal SoloAbilitate As Boolean, ByVal Opzione1 As Boolean, ByVal Data As Date, ByVal Opzione2 As Boolean) As List(Of CommessaClass)
        If String.IsNullOrWhiteSpace(Ordinamento) Then Ordinamento = "Codice"
        Return (From v As DataRowView In Ordina(LeggiCommesse(), Ordinamento)
                Where Not SoloAbilitate OrElse ((Campo(v.Row, "DataInizio") Is Nothing OrElse CampoData(v.Row, "DataInizio").Date <= Data.Date) AndAlso
                                                (Campo(v.Row, "DataFine") Is Nothing OrElse CampoData(v.Row, "DataFine").Date >= Data.Date))
                Select NuovaCommessa(v.Row)).ToList
    End Function

    ''' <summary>
    ''' The job order with that code; one with empty Descrizione when absent.
    ''' </summary>
    Public Function GetCommessa_ByCodice(ByVal Codice As Integer) As CommessaClass
        Dim Riga = Righe(LeggiCommesse()).FirstOrDefault(Function(r) CampoIntero(r, "Codice") = Codice)
        If Riga Is Nothing Then Return New CommessaClass
        Return NuovaCommessa(Riga)
    End Function

    ''' <summary>
    ''' OrariValidi is stored as codes separated by ";" ("1;2").
    ''' </summary>
    Private Shared Function NuovaCommessa(ByVal Riga As DataRow) As CommessaClass
        Dim Commessa As New CommessaClass With {.Codice = CampoIntero(Riga, "Codice"), .Descrizione = CampoTesto(Riga, "Descrizione")}
        For Each Parte As String In CampoTesto(Riga, "OrariValidi").Split(";"c)
            Dim CodiceOrario As Integer
            If Integer.TryParse(Parte.Trim, CodiceOrario) Then Commessa.OrariValidi.Add(CodiceOrario)
        Next
        Return Commessa
    End Function

    Private Function LeggiCommesse() As DataTable
        Return Leggi(PercorsoFile(ConfigurazioniSoftware, "Commesse.xml"),
                     New DataColumn("Codice", GetType(Integer)), New DataColumn("Descrizione", GetType(String)),
                     New DataColumn("DataInizio", GetType(Date)), New DataColumn("DataFine", GetType(Date)),
                     New DataColumn("OrariValidi", GetType(String)))
    End Function

End Class

''' <summary>
''' Hour configurations (OrariConfigurazione.xml), shipped with the program: read only.
''' </summary>
Public Class OrariConfigurazione

    Public Property ConfigurazioniSoftware As ConfigurazioniSoftware

    ''' <summary>
    ''' Configurations sorted by the expression ("" = by Codice); with SoloConResiduo only those
    ''' with HasResiduo. The other flags are ignored.
    ''' </summary>
    Public Function Load(ByVal Ordinamento As String, ByVal SoloConResiduo As Boolean, ByVal Opzione1 As Boolean, ByVal Opzione2 As Boolean, ByVal Opzione3 As Boolean) As List(Of OrarioConfigurazioneClass)
        If String.IsNullOrWhiteSpace(Ordinamento) Then Ordinamento = "Codice"
        Dim dt = Leggi(PercorsoFile(ConfigurazioniSoftware, "OrariConfigurazione.xml"),
                       New DataColumn("Codice", GetType(Integer)), New DataColumn("Descrizione", GetType(String)),
                       New DataColumn("HasDefault", GetType(Boolean)), New DataColumn("HasGiorniDefinition", GetType(Boolean)),
                       New DataColumn("HasResiduo", GetType(Boolean)))
        Return (From v As DataRowView In Ordina(dt, Ordinamento)
                Where Not SoloConResiduo OrElse CampoVero(v.Row, "HasResiduo")
                Select New OrarioConfigurazioneClass With {.Codice = CampoIntero(v.Row, "Codice"), .Descrizione = CampoTesto(v.Row, "Descrizione"),
                                                           .HasDefault = CampoVero(v.Row, "HasDefault"), .HasGiorniDefinition = CampoVero(v.Row, "HasGiorniDefinition")}).ToList
    End Function

End Class

''' <summary>
''' Employee reminders (Appunti.xml).
''' </summary>
Public Class Appunti

    Public Property ConfigurazioniSoftware As ConfigurazioniSoftware

    ''' <summary>
    ''' Reminders of the employee by date.
    ''' </summary>
    Public Function LoadForDipendente(ByVal Codice As Integer) As List(Of AppuntoClass)
        Return (From r In Righe(LeggiAppunti())
                Where CampoIntero(r, "DipendenteID") = Codice
                Select New AppuntoClass With {.ID = CampoIntero(r, "ID"), .DipendenteID = Codice,
                                              .DataSegnalazione = CampoData(r, "DataSegnalazione"), .DataSegnalazioneOld = CampoData(r, "DataSegnalazione"),
                                              .Nota = CampoTesto(r, "Nota"), .DaSegnalare = CampoVero(r, "DaSegnalare")}).OrderBy(Function(a) a.DataSegnalazione).ToList
    End Function

    ''' <summary>
    ''' Elimina deletes the stored record of that ID; ID 0 inserts with a new ID (highest + 1);
    ''' otherwise the record with that ID and DataSegnalazioneOld gets the new date, note and flag.
    ''' </summary>
    Public Sub Save(ByVal Lista As List(Of AppuntoClass))
        Dim dt = LeggiAppunti()
        For Each Appunto As AppuntoClass In Lista
            Dim ID As Integer = Appunto.ID
            Dim Riga As DataRow
            If Appunto.Elimina Then
                If ID <> 0 Then EliminaRighe(dt, Function(r) CampoIntero(r, "ID") = ID)
                Continue For
            ElseIf ID = 0 Then
                ID = Righe(dt).Select(Function(r) CampoIntero(r, "ID")).DefaultIfEmpty(0).Max + 1
                Riga = dt.Rows.Add()
                Riga("ID") = ID
                Riga("DipendenteID") = Appunto.DipendenteID
            Else
                Dim DataOld As Date = Appunto.DataSegnalazioneOld
                Riga = Righe(dt).FirstOrDefault(Function(r) CampoIntero(r, "ID") = ID AndAlso CampoData(r, "DataSegnalazione") = DataOld)
                If Riga Is Nothing Then Continue For
            End If
            Riga("DataSegnalazione") = Appunto.DataSegnalazione
            Riga("Nota") = If(Appunto.Nota, "")
            Riga("DaSegnalare") = Appunto.DaSegnalare
        Next
        Scrivi(dt, PercorsoFile(ConfigurazioniSoftware, "Appunti.xml"))
    End Sub

    Public Sub DeleteForDipendente(ByVal Codice As Integer)
        Dim dt = LeggiAppunti()
        EliminaRighe(dt, Function(r) CampoIntero(r, "DipendenteID") = Codice)
        Scrivi(dt, PercorsoFile(ConfigurazioniSoftware, "Appunti.xml"))
    End Sub

    Private Function LeggiAppunti() As DataTable
        Return Leggi(PercorsoFile(ConfigurazioniSoftware, "Appunti.xml"),
                     New DataColumn("ID", GetType(Integer)), New DataColumn("DipendenteID", GetType(Integer)),
                     New DataColumn("DataSegnalazione", GetType(Date)), New DataColumn("Nota", GetType(String)),
                     New DataColumn("DaSegnalare", GetType(Boolean)))
    End Function

End Class

''' <summary>
''' Hourly costs and revenues of the employees (CostiRicavi.xml): one record per employee, ID,
''' start date and hour configuration.
''' </summary>
Public Class CostiRicavi

    Public Property ConfigurazioniSoftware As ConfigurazioniSoftware

    ''' <summary>
    ''' Records of the employee sorted by ID, DataDa, OrarioID. Filtro is not used: all are returned.
    ''' </summary>
    Public Function GetCostiRicavi_ForDipendente(ByVal Codice As Integer, ByVal Filtro As Object) As List(Of CostoRicavoClass)
        Return (From r In Righe(LeggiCostiRicavi())
                Where CampoIntero(r, "DipendenteID") = Codice
                Select New CostoRicavoClass With {.DipendenteID = Codice, .ID = CampoIntero(r, "ID"), .DataDa = CampoData(r, "DataDa"),
                                                  .CommessaID = CampoIntero(r, "CommessaID"), .OrarioID = CampoIntero(r, "OrarioID"),
                                                  .Costo = CampoNumero(r, "Costo"), .Ricavo = CampoNumero(r, "Ricavo")}) _
            .OrderBy(Function(c) c.ID).ThenBy(Function(c) c.DataDa).ThenBy(Function(c) c.OrarioID).ToList
    End Function

    ''' <summary>
    ''' For each (DipendenteID, ID) in the list the stored records are replaced by the list's items
    ''' without Elimina; an Elimina item so just deletes its ID's records.
    ''' </summary>
    Public Sub Save(ByVal Lista As List(Of CostoRicavoClass))
        Dim dt = LeggiCostiRicavi()
        For Each Chiave In Lista.Select(Function(c) New With {Key c.DipendenteID, Key c.ID}).Distinct.ToList
            EliminaRighe(dt, Function(r) CampoIntero(r, "DipendenteID") = Chiave.DipendenteID AndAlso CampoIntero(r, "ID") = Chiave.ID)
        Next
        For Each c As CostoRicavoClass In Lista.Where(Function(x) Not x.Elimina)
            With dt.Rows.Add()
                .Item("DipendenteID") = c.DipendenteID
                .Item("ID") = c.ID
                .Item("DataDa") = c.DataDa
                .Item("CommessaID") = c.CommessaID
                .Item("OrarioID") = c.OrarioID
                .Item("Costo") = c.Costo
                .Item("Ricavo") = c.Ricavo
            End With
        Next
        Scrivi(dt, PercorsoFile(ConfigurazioniSoftware, "CostiRicavi.xml"))
    End Sub

    Private Function LeggiCostiRicavi() As DataTable
        Return Leggi(PercorsoFile(ConfigurazioniSoftware, "CostiRicavi.xml"),
                     New DataColumn("DipendenteID", GetType(Integer)), New DataColumn("ID", GetType(Integer)),
                     New DataColumn("DataDa", GetType(Date)), New DataColumn("CommessaID", GetType(Integer)),
                     New DataColumn("OrarioID", GetType(Integer)), New DataColumn("Costo", GetType(Double)),
                     New DataColumn("Ricavo", GetType(Double)))
    End Function

End Class

''' <summary>
''' Fixed lists for the combos.
''' </summary>
Public Class GlobalCollections

    Public Property ConfigurazioniSoftware As ConfigurazioniSoftware

    ''' <summary>
    ''' The four hiring types, IDs 0-3, with their texts (indices 824-827).
    ''' </summary>
    Public Function LoadDipendentiTipiAssunzione() As List(Of GenericListClass)
        Return Enumerable.Range(0, 4).Select(Function(i) New GenericListClass With {.ID = i, .Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(824 + i)}).ToList
    End Function

End Class
