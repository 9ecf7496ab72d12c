''' <summary>
''' How a field shows on the sheet: label and value on one line, a heading with the label only,
''' or the image whose file name is the value.
''' </summary>
Public Enum TipoCampoReport
    Tipo_Valore = 0
    Tipo_Label
    Tipo_Image
End Enum

''' <summary>
''' One field of the sheet: its kind, the DescrizioniInLingua index of its label and the column of
''' dtDetails holding its value. SuppressIfNoValue leaves the field out when the value is empty.
''' </summary>
Public Class clsCampoReport
    Public Property Tipo As TipoCampoReport = TipoCampoReport.Tipo_Valore
    Public Property LabelIndex As Integer
    Public Property DataField As String = String.Empty
    Public Property SuppressIfNoValue As Boolean
End Class
