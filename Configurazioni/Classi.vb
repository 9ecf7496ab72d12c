''' <summary>
''' One employee as listed by Dipendenti.Load: the fields the navigation combo and the print tree use.
''' </summary>
Public Class DipendenteClass
    Public Property Codice As Integer
    Public Property Cognome As String = String.Empty
    Public Property Nome As String = String.Empty
    Public Property TipoAssunzione As Integer

    ''' <summary>
    ''' Surname and name separated by one space.
    ''' </summary>
    Public ReadOnly Property NomeCompleto As String
        Get
            Return Cognome & " " & Nome
        End Get
    End Property
End Class

''' <summary>
''' A job order; OrariValidi holds the hour configuration codes allowed on it.
''' </summary>
Public Class CommessaClass
    Public Property Codice As Integer
    Public Property Descrizione As String = String.Empty
    Public Property OrariValidi As New List(Of Integer)
End Class

''' <summary>
''' An hour configuration (ordinary, overtime, holidays...).
''' </summary>
Public Class OrarioConfigurazioneClass
    Public Property Codice As Integer
    Public Property Descrizione As String = String.Empty
    Public Property HasDefault As Boolean
    Public Property HasGiorniDefinition As Boolean
End Class

''' <summary>
''' Standard hours of an employee for one job order, hour configuration and week day (1-7).
''' </summary>
Public Class OrarioStandardClass
    Public Property DipendenteCodice As Integer
    Public Property CommessaCodice As Integer
    Public Property CodiceOrario As Integer
    Public Property Giorno As Integer
    Public Property Ore As Integer
    Public Property Minuti As Integer
End Class

''' <summary>
''' Residual hours of one hour configuration over the period DataDa-DataA.
''' </summary>
Public Class OrarioResiduoClass
    Public Property DataDa As Date
    Public Property DataA As Date
    Public Property OrarioCodice As Integer
    Public Property Giorni As Double
    Public Property Ore As Integer
    Public Property Minuti As Integer
End Class

''' <summary>
''' Hourly cost and revenue of an employee for one hour configuration, valid from DataDa.
''' Elimina asks CostiRicavi.Save to delete the records of that ID.
''' </summary>
Public Class CostoRicavoClass
    Public Property ID As Integer
    Public Property DipendenteID As Integer
    Public Property CommessaID As Integer
    Public Property OrarioID As Integer
    Public Property DataDa As Date
    Public Property Costo As Double
    Public Property Ricavo As Double
    Public Property Elimina As Boolean
End Class

''' <summary>
''' A reminder of an employee. ID 0 means not stored yet; DataSegnalazioneOld is the date as loaded,
''' used by Appunti.Save to find the stored record; Elimina asks Save to delete it.
''' </summary>
Public Class AppuntoClass
    Public Property ID As Integer
    Public Property DipendenteID As Integer
    Public Property DataSegnalazione As Date
    Public Property DataSegnalazioneOld As Date
    Public Property Nota As String = String.Empty
    Public Property DaSegnalare As Boolean
    Public Property Elimina As Boolean
End Class

''' <summary>
''' A file attached to an employee: Percorso is its full path, Descrizione the name shown in lists.
''' </summary>
Public Class AllegatoDipendenteClass
    Public Property DipendenteCodice As Integer
    Public Property Percorso As String = String.Empty
    Public Property Descrizione As String = String.Empty
End Class

''' <summary>
''' Generic item for combo lists (ValueMember "ID" or "Key", DisplayMember "Descrizione").
''' </summary>
Public Class GenericListClass
    Public Property ID As Integer
    Public Property Key As String = String.Empty
    Public Property Descrizione As String = String.Empty
End Class

''' <summary>
''' Kind of list requested from an archive.
''' </summary>
Public Enum ConnectionTypeClass
    UnCheckSelect
End Enum
