''' <summary>
''' Layout and binding properties shared by every control of the program. ConfigurazioneStandardOggetti
''' places controls by PosizioneRiga and PosizioneColonna and gives them the text of
''' IndiceDescrizione; AzzeraForm, RiempiForm, SalvataggioDati and CreateTable work on DataField.
''' </summary>
Public Interface IMyOggetto
    Property PosizioneRiga As Integer
    Property PosizioneColonna As Integer
    Property IndiceDescrizione As Integer
    Property DataField As String
End Interface

''' <summary>
''' Base of every form of the program.
''' </summary>
Public Class MyForm
    Inherits Form

    ''' <summary>
    ''' Until a control of the program takes the focus, the form itself is the active object, so
    ''' objActiveControl is never Nothing once a form shows.
    ''' </summary>
    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        If MyObjDefinition.objActiveControl Is Nothing Then MyObjDefinition.Attiva(Me)
        MyBase.OnShown(e)
    End Sub
End Class

''' <summary>
''' The control of the program that has the focus and its text when it got it: the forms compare
''' the two to tell whether a key press changed the field.
''' </summary>
Public Class MyObjDefinition
    Public Shared objActiveControl As MyObjDefinition
    Public Oggetto As Control
    Public OldValue As String

    Friend Shared Sub Attiva(ByVal Oggetto As Control)
        objActiveControl = New MyObjDefinition With {.Oggetto = Oggetto, .OldValue = Oggetto.Text}
    End Sub
End Class

Public Class MyPanel
    Inherits DevComponents.DotNetBar.PanelEx
    Implements IMyOggetto
    Public Property PosizioneRiga As Integer Implements IMyOggetto.PosizioneRiga
    Public Property PosizioneColonna As Integer Implements IMyOggetto.PosizioneColonna
    Public Property IndiceDescrizione As Integer Implements IMyOggetto.IndiceDescrizione
    Public Property DataField As String Implements IMyOggetto.DataField
End Class

Public Class MyLabel
    Inherits Label
    Implements IMyOggetto
    Public Property PosizioneRiga As Integer Implements IMyOggetto.PosizioneRiga
    Public Property PosizioneColonna As Integer Implements IMyOggetto.PosizioneColonna
    Public Property IndiceDescrizione As Integer Implements IMyOggetto.IndiceDescrizione
    Public Property DataField As String Implements IMyOggetto.DataField

    Public Sub New(ByVal Tipo As Integer)
        AutoSize = True
        BackColor = Color.Transparent
    End Sub
End Class

Public Class MyButton
    Inherits Button
    Implements IMyOggetto
    Public Property PosizioneRiga As Integer Implements IMyOggetto.PosizioneRiga
    Public Property PosizioneColonna As Integer Implements IMyOggetto.PosizioneColonna
    Public Property IndiceDescrizione As Integer Implements IMyOggetto.IndiceDescrizione
    Public Property DataField As String Implements IMyOggetto.DataField

    Public Sub New(ByVal Tipo As Integer)
        Size = New Size(80, 25)
        UseVisualStyleBackColor = True
    End Sub
End Class

Public Class MyRadioButton
    Inherits RadioButton
    Implements IMyOggetto
    Public Property PosizioneRiga As Integer Implements IMyOggetto.PosizioneRiga
    Public Property PosizioneColonna As Integer Implements IMyOggetto.PosizioneColonna
    Public Property IndiceDescrizione As Integer Implements IMyOggetto.IndiceDescrizione
    Public Property DataField As String Implements IMyOggetto.DataField

    Public Sub New()
        AutoSize = True
    End Sub
End Class

''' <summary>
''' Text box that records itself as the active object when it gets the focus.
''' </summary>
Public Class MyTextBox
    Inherits TextBox
    Implements IMyOggetto
    Public Property PosizioneRiga As Integer Implements IMyOggetto.PosizioneRiga
    Public Property PosizioneColonna As Integer Implements IMyOggetto.PosizioneColonna
    Public Property IndiceDescrizione As Integer Implements IMyOggetto.IndiceDescrizione
    Public Property DataField As String Implements IMyOggetto.DataField

    Public Sub New(Optional ByVal Tipo As Integer = 1)
    End Sub

    ''' <summary>
    ''' Limits the text to n characters and makes the box wide enough to show them.
    ''' </summary>
    Public Sub Definisci_MaxLenght(ByVal n As Integer)
        MaxLength = n
        Width = LarghezzaCaratteri(Me, n)
    End Sub

    Protected Overrides Sub OnEnter(ByVal e As EventArgs)
        MyObjDefinition.Attiva(Me)
        MyBase.OnEnter(e)
    End Sub

    Friend Shared Function LarghezzaCaratteri(ByVal Oggetto As Control, ByVal n As Integer) As Integer
        Return TextRenderer.MeasureText(New String("0"c, n), Oggetto.Font).Width + 8
    End Function
End Class

''' <summary>
''' Text box for numbers: only digits (and the decimal separator when decimals are allowed) can be
''' typed, and the text stays plain, without thousands separators, since the forms parse it.
''' Definisci_Limiti keeps the number from Minimo to Massimo, with at most Decimali decimals.
''' </summary>
Public Class MyNumericBox
    Inherits MyTextBox

    Private Massimo As Double = Double.MaxValue
    Private Minimo As Double
    Private Decimali As Integer

    Public Sub New()
        TextAlign = HorizontalAlignment.Right
    End Sub

    Public Sub Definisci_Limiti(ByVal Massimo As Double, ByVal Minimo As Double, ByVal Decimali As Integer)
        Me.Massimo = Massimo
        Me.Minimo = Minimo
        Me.Decimali = Decimali
        Definisci_MaxLenght(Math.Truncate(Massimo).ToString.Length + If(Decimali > 0, Decimali + 1, 0))
    End Sub

    Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
        e.Handled = Not CarattereNumerico(e.KeyChar, Decimali)
        MyBase.OnKeyPress(e)
    End Sub

    ''' <summary>
    ''' A number out of the limits gives way to the text the box had when it got the focus, as a
    ''' refused grid cell keeps its old value.
    ''' </summary>
    Protected Overrides Sub OnValidating(ByVal e As System.ComponentModel.CancelEventArgs)
        If Not EntroLimiti(Text, Massimo, Minimo, Decimali) AndAlso MyObjDefinition.objActiveControl IsNot Nothing AndAlso MyObjDefinition.objActiveControl.Oggetto Is Me Then Text = MyObjDefinition.objActiveControl.OldValue
        MyBase.OnValidating(e)
    End Sub

    Friend Shared Function CarattereNumerico(ByVal c As Char, ByVal Decimali As Integer) As Boolean
        Return Char.IsDigit(c) OrElse Char.IsControl(c) OrElse (Decimali > 0 AndAlso c.ToString = Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
    End Function

    ''' <summary>
    ''' True when the text is empty, or a number from Minimo to Massimo with at most Decimali
    ''' decimals.
    ''' </summary>
    Friend Shared Function EntroLimiti(ByVal Testo As String, ByVal Massimo As Double, ByVal Minimo As Double, ByVal Decimali As Integer) As Boolean
        If String.IsNullOrEmpty(Testo) Then Return True
        Dim Valore As Double
        If Not Double.TryParse(Testo, Globalization.NumberStyles.AllowDecimalPoint, Globalization.CultureInfo.CurrentCulture, Valore) Then Return False
        Dim Separatore As Integer = Testo.IndexOf(Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
        Return Valore >= Minimo AndAlso Valore <= Massimo AndAlso (Separatore < 0 OrElse Testo.Length - Separatore - 1 <= Decimali)
    End Function
End Class

Public Class MyComboBox
    Inherits ComboBox
    Implements IMyOggetto
    Public Property PosizioneRiga As Integer Implements IMyOggetto.PosizioneRiga
    Public Property PosizioneColonna As Integer Implements IMyOggetto.PosizioneColonna
    Public Property IndiceDescrizione As Integer Implements IMyOggetto.IndiceDescrizione
    Public Property DataField As String Implements IMyOggetto.DataField

    Public Sub New(ByVal Tipo As Integer)
    End Sub

    Public Sub Definisci_MaxLenght(ByVal n As Integer)
        MaxLength = n
        Width = MyTextBox.LarghezzaCaratteri(Me, n) + SystemInformation.VerticalScrollBarWidth
    End Sub

    Protected Overrides Sub OnEnter(ByVal e As EventArgs)
        MyObjDefinition.Attiva(Me)
        MyBase.OnEnter(e)
    End Sub
End Class

''' <summary>
''' Date box. NoDataValue is the custom format that shows "no date". Text returns what the box
''' shows, since Mono's DateTimePicker.Text always returns an empty string.
''' </summary>
Public Class MyDateBox
    Inherits DateTimePicker
    Implements IMyOggetto
    Public Property PosizioneRiga As Integer Implements IMyOggetto.PosizioneRiga
    Public Property PosizioneColonna As Integer Implements IMyOggetto.PosizioneColonna
    Public Property IndiceDescrizione As Integer Implements IMyOggetto.IndiceDescrizione
    Public Property DataField As String Implements IMyOggetto.DataField
    Public Property NoDataValue As String = "--/--/----"

    Public Sub New()
        Format = DateTimePickerFormat.Short
        Width = 120
    End Sub

    Public Overrides Property Text As String
        Get
            Select Case Format
                Case DateTimePickerFormat.Custom
                    Return Value.ToString(CustomFormat, Globalization.CultureInfo.InvariantCulture)
                Case DateTimePickerFormat.Long
                    Return Value.ToLongDateString
                Case DateTimePickerFormat.Time
                    Return Value.ToLongTimeString
                Case Else
                    Return Value.ToShortDateString
            End Select
        End Get
        Set(ByVal value As String)
            MyBase.Text = value
        End Set
    End Property

    Protected Overrides Sub OnEnter(ByVal e As EventArgs)
        MyObjDefinition.Attiva(Me)
        MyBase.OnEnter(e)
    End Sub
End Class

''' <summary>
''' Link beside a date box: a click shows NoDataValue in that box, and marks nothing else.
''' </summary>
Public Class MyLink_NoData
    Inherits LinkLabel
    Implements IMyOggetto
    Public Property PosizioneRiga As Integer Implements IMyOggetto.PosizioneRiga
    Public Property PosizioneColonna As Integer Implements IMyOggetto.PosizioneColonna
    Public Property IndiceDescrizione As Integer Implements IMyOggetto.IndiceDescrizione
    Public Property DataField As String Implements IMyOggetto.DataField

    Private _txtControlData As MyDateBox
    Public Property txtControlData As MyDateBox
        Get
            Return _txtControlData
        End Get
        Set(ByVal value As MyDateBox)
            _txtControlData = value
            Text = value.NoDataValue
        End Set
    End Property

    Public Sub New()
        AutoSize = True
    End Sub

    Protected Overrides Sub OnLinkClicked(ByVal e As LinkLabelLinkClickedEventArgs)
        txtControlData.Format = DateTimePickerFormat.Custom
        txtControlData.CustomFormat = txtControlData.NoDataValue
        MyBase.OnLinkClicked(e)
    End Sub
End Class

''' <summary>
''' Toolbar with a label at its right that shows the description of the button under the mouse.
''' </summary>
Public Class MyToolBar
    Inherits ToolBar
    Public ReadOnly ToolTip As New Label With {.TextAlign = ContentAlignment.MiddleRight, .Width = 300, .AutoSize = False}

    Public Sub New()
        Appearance = ToolBarAppearance.Flat
        Controls.Add(ToolTip)
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        Dim Testo As String = String.Empty
        For Each Bottone As ToolBarButton In Buttons
            If Bottone.Rectangle.Contains(e.Location) Then Testo = Bottone.ToolTipText
        Next
        ToolTip.Text = Testo
        MyBase.OnMouseMove(e)
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
        ToolTip.Text = String.Empty
        MyBase.OnMouseLeave(e)
    End Sub
End Class

Public Class MyToolBarButton
    Inherits ToolBarButton
    Public Property IndiceDescrizione As Integer
End Class
