''' <summary>
''' Shows a photo large, with a close button below. The caller keeps one instance and shows it again
''' and again, setting the properties before each ShowDialog: the controls are built at the first
''' load, and the title, the button text and the picture are refreshed every time the form shows.
''' </summary>
Public Class Visualizza
    Inherits Configurazioni.MyForm

    Public Property ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware

    ''' <summary>
    ''' Title of the form.
    ''' </summary>
    Public Property TextForm As String = String.Empty

    ''' <summary>
    ''' Text of the close button.
    ''' </summary>
    Public Property TextAnnulla As String = String.Empty

    ''' <summary>
    ''' Full path of the image shown.
    ''' </summary>
    Public Property PercorsoFoto As String = String.Empty

    Private ReadOnly picFoto As New PictureBox
    Private WithEvents btnAnnulla As New Configurazioni.MyButton(1)

    ''' <summary>
    ''' Set once the controls exist, so a later load does not add them again.
    ''' </summary>
    Private bCostruito As Boolean

#Region " FORM "

    Private Sub Form_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        If Me.bCostruito Then Exit Sub
        Me.ConfigurazioniSoftware.DefinizioneObjStd(Me, "")

        ' A square of 60% of the screen height; the image keeps its proportions inside it.
        Dim Lato As Integer = CInt(Screen.PrimaryScreen.Bounds.Height * 0.6)
        Dim Margine As Integer = CInt(10 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        With Me.picFoto
            .SizeMode = PictureBoxSizeMode.Zoom
            .BorderStyle = BorderStyle.FixedSingle
            .Bounds = New Rectangle(Margine, Margine, Lato, Lato)
        End With
        Me.Controls.Add(Me.picFoto)
        Me.Controls.Add(Me.btnAnnulla)
        Me.CancelButton = Me.btnAnnulla

        Me.ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        Me.btnAnnulla.Top = Me.picFoto.Bottom + Margine
        Me.ClientSize = New Size(Me.picFoto.Right + Margine, Me.btnAnnulla.Bottom + Margine)
        Me.bCostruito = True
    End Sub

    ''' <summary>
    ''' Every show takes the current title, button text and photo.
    ''' </summary>
    Private Sub Form_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.VisibleChanged
        If Not Me.Visible OrElse Not Me.bCostruito Then Exit Sub
        Me.Text = Me.TextForm
        With Me.btnAnnulla
            .Text = Me.TextAnnulla
            .Width = Math.Max(100, TextRenderer.MeasureText(.Text, .Font).Width + 16)
            .Left = Me.picFoto.Right - .Width
        End With

        Dim Precedente As Image = Me.picFoto.Image
        Me.picFoto.Image = CaricaImmagine(Me.PercorsoFoto)
        If Precedente IsNot Nothing Then Precedente.Dispose()

        Me.CenterToScreen()
        Me.btnAnnulla.Focus()
    End Sub

#End Region

    ''' <summary>
    ''' A copy of the image read through memory, so the file is not kept locked; Nothing when the
    ''' file is missing or is not an image.
    ''' </summary>
    Private Shared Function CaricaImmagine(ByVal Percorso As String) As Image
        If String.IsNullOrEmpty(Percorso) OrElse Not IO.File.Exists(Percorso) Then Return Nothing
        Try
            Using Flusso As New IO.MemoryStream(IO.File.ReadAllBytes(Percorso)), Letta As Image = Image.FromStream(Flusso)
                Return New Bitmap(Letta)
            End Using
        Catch ex As Exception When TypeOf ex Is ArgumentException OrElse TypeOf ex Is IO.IOException OrElse TypeOf ex Is OutOfMemoryException OrElse TypeOf ex Is UnauthorizedAccessException
            Return Nothing
        End Try
    End Function

    Private Sub btnAnnulla_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAnnulla.Click
        Me.Close()
    End Sub

End Class
