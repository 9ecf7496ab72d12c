Imports C1.Win.C1TrueDBGrid

''' <summary>
''' Grid of the program. Its columns are MyDataGridTextColumn and its subclasses, each naming the
''' split it belongs to; ConfigurazioneStandardOggetti applies them to the splits and sizes the grid:
''' width from the visible columns, height from MaxRow rows.
''' </summary>
Public Class MyDataGrid
    Inherits C1TrueDBGrid
    Implements IMyOggetto
    Public Property PosizioneRiga As Integer Implements IMyOggetto.PosizioneRiga
    Public Property PosizioneColonna As Integer Implements IMyOggetto.PosizioneColonna
    Public Property IndiceDescrizione As Integer Implements IMyOggetto.IndiceDescrizione
    Public Property DataField As String Implements IMyOggetto.DataField
    Public Property MaxRow As Integer

    ''' <summary>
    ''' Set by ConfigurazioneStandardOggetti; DeleteRow takes its question from it.
    ''' </summary>
    Friend ConfigurazioniSoftware As ConfigurazioniSoftware

    Public Sub New()
        RowHeight = 18
        RecordSelectorWidth = 20
    End Sub

    ''' <summary>
    ''' Removes the current row from the bound data, after asking when told to. False when there
    ''' is no row or the answer is No.
    ''' </summary>
    Public Function DeleteRow(ByVal Chiedi As Boolean) As Boolean
        If Row < 0 OrElse Row >= RowCount Then Return False
        If Chiedi AndAlso MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.EliminaRigaGrid), ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.No Then Return False
        Delete()
        Return True
    End Function

    ''' <summary>
    ''' In a number column only digits, and the decimal separator when decimals are allowed, can be
    ''' typed.
    ''' </summary>
    Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
        Dim Colonna As MyDataGridNumericColumn = If(Col >= 0 AndAlso Col < Columns.Count, TryCast(Columns(Col), MyDataGridNumericColumn), Nothing)
        If Colonna IsNot Nothing Then e.Handled = Not MyNumericBox.CarattereNumerico(e.KeyChar, Colonna.Decimali)
        MyBase.OnKeyPress(e)
    End Sub

    ''' <summary>
    ''' A number column takes only a number within its limits: any other value is refused, the old
    ''' one stays, and the form does not see the update.
    ''' </summary>
    Protected Overrides Sub OnBeforeColUpdate(ByVal e As BeforeColUpdateEventArgs)
        Dim Colonna As MyDataGridNumericColumn = TryCast(e.Column.DataColumn, MyDataGridNumericColumn)
        If Colonna IsNot Nothing AndAlso Not Colonna.EntroLimiti(e.Column.DataColumn.Text) Then
            e.Cancel = True
        Else
            MyBase.OnBeforeColUpdate(e)
        End If
    End Sub

    ''' <summary>
    ''' Gives each column its caption and shows it only in its own split, with its width, lock,
    ''' button and alignment, then sizes the grid.
    ''' </summary>
    Friend Sub Configura(ByVal Configurazione As ConfigurazioniSoftware)
        ConfigurazioniSoftware = Configurazione
        Dim Larghezza As Integer = If(RecordSelectors, RecordSelectorWidth, 0)
        For Each Colonna As C1DataColumn In Columns
            Dim MyColonna As MyDataGridTextColumn = TryCast(Colonna, MyDataGridTextColumn)
            If MyColonna Is Nothing Then Continue For
            If MyColonna.IndiceDescrizione > 0 Then MyColonna.Caption = Configurazione.DescrizioniInLingua(MyColonna.IndiceDescrizione)
            MyColonna.DataWidth = MyColonna.MaxLength
            For s As Integer = 0 To Splits.Count - 1
                With Splits(s).DisplayColumns(MyColonna)
                    .Visible = MyColonna.Visibile AndAlso MyColonna.Split = s
                    .Width = MyColonna.Width
                    .Locked = MyColonna.Locked
                    .Button = MyColonna.ButtonStyle
                    .Style.HorizontalAlignment = If(MyColonna.Allineamento = MyDataGridTextColumn.valAllineamento.Centro, AlignHorzEnum.Center, AlignHorzEnum.Near)
                    If .Visible Then Larghezza += .Width
                End With
            Next
        Next
        Rebind()
        If VScrollBar.Style <> ScrollBarStyleEnum.None Then Larghezza += SystemInformation.VerticalScrollBarWidth
        Dim Didascalia As Integer = 0
        For Each SplitGriglia As Split In Splits
            If Not String.IsNullOrWhiteSpace(SplitGriglia.Caption) Then Didascalia = Math.Max(Didascalia, SplitGriglia.CaptionHeight)
        Next
        Width = Larghezza + 4
        Height = Didascalia + Splits(0).ColumnCaptionHeight + MaxRow * RowHeight + 4 + If(HScrollBar.Style <> ScrollBarStyleEnum.None, SystemInformation.HorizontalScrollBarHeight, 0)
    End Sub
End Class

''' <summary>
''' Grid column: Split is the index of the split that shows it, Visibile hides it everywhere.
''' </summary>
Public Class MyDataGridTextColumn
    Inherits C1DataColumn

    Public Enum valAllineamento
        Sinistra
        Centro
    End Enum

    Public Property IndiceDescrizione As Integer
    Public Property Split As Integer
    Public Property Width As Integer = 100
    Public Property Locked As Boolean
    Public Property Visibile As Boolean = True
    Public Property Allineamento As valAllineamento
    Public Property ButtonStyle As Boolean
    Public Property EnableDateTimeEditor As Boolean
    Public Property MaxLength As Integer
End Class

Public Class MyDataGridNumericColumn
    Inherits MyDataGridTextColumn

    Private Massimo As Double = Double.MaxValue
    Private Minimo As Double
    Friend Decimali As Integer

    Public Sub New()
        Allineamento = valAllineamento.Centro
    End Sub

    ''' <summary>
    ''' Keeps the values from Minimo to Massimo with at most Decimali decimals (see MyDataGrid), and
    ''' the typed text to the digits of the maximum, plus the decimals.
    ''' </summary>
    Public Sub Definisci_Limiti(ByVal Massimo As Double, ByVal Minimo As Double, ByVal Decimali As Integer)
        Me.Massimo = Massimo
        Me.Minimo = Minimo
        Me.Decimali = Decimali
        MaxLength = Math.Truncate(Massimo).ToString.Length + If(Decimali > 0, Decimali + 1, 0)
    End Sub

    Friend Function EntroLimiti(ByVal Testo As String) As Boolean
        Return MyNumericBox.EntroLimiti(Testo, Massimo, Minimo, Decimali)
    End Function
End Class

''' <summary>
''' Column shown and edited as a check box.
''' </summary>
Public Class MyDataGridCheckBoxColumn
    Inherits MyDataGridTextColumn

    Public Sub New()
        ValueItems.Presentation = PresentationEnum.CheckBox
        Allineamento = valAllineamento.Centro
    End Sub
End Class

''' <summary>
''' Button column that the forms use to delete a row.
''' </summary>
Public Class MyDataGridDeleteRowColumn
    Inherits MyDataGridTextColumn

    Public Sub New()
        ButtonStyle = True
        Width = 30
    End Sub
End Class
