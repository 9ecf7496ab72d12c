<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class StampaParametri
    Inherits Configurazioni.MyForm

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New ComponentModel.Container()
        AutoScaleMode = AutoScaleMode.Font
        Text = "StampaParametri"
    End Sub

    Private ReadOnly panelTipo As New Configurazioni.MyPanel()
    Private ReadOnly optTipoTesserino As New Configurazioni.MyRadioButton
    Private ReadOnly optAll As New Configurazioni.MyRadioButton
    Private ReadOnly optSeleziona As New Configurazioni.MyRadioButton
    Private ReadOnly lblOrdinamento As New Configurazioni.MyLabel(1)
    Private ReadOnly cmbOrdinamento As New Configurazioni.MyComboBox(1)
    Private ReadOnly tvwDipendenti As New System.Windows.Forms.TreeView
    Private ReadOnly lblTemplate As New Configurazioni.MyLabel(1)
    Private ReadOnly cmbTemplate As New Configurazioni.MyComboBox(1)
    Private ReadOnly lblLogoFirma As New Configurazioni.MyLabel(1)
    Private ReadOnly cmbLogoFirma As New Configurazioni.MyComboBox(1)
    Private WithEvents btnLogoFirma As New Configurazioni.MyButton(1)
    Private ReadOnly lblPath As New Configurazioni.MyLabel(1)
    Private ReadOnly txtPath As New Configurazioni.MyTextBox(1)
    Private WithEvents btnPath As New Configurazioni.MyButton(1)
    Private ReadOnly btnOK As New Configurazioni.MyButton(1)
    Private ReadOnly btnAnnulla As New Configurazioni.MyButton(1)

End Class
