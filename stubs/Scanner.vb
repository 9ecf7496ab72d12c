' Stand-in for the scanner device (not available here): it acquires from the image files in the folder Scanner/ of the data folder, as the README says.
Namespace Scanner

    ''' <summary>
    ''' Acquisition dialog. The "sources" are the image files (*.jpg, *.jpeg, *.png, *.bmp) of the
    ''' folder Scanner in the data folder (PercorsoDati of the caller's settings, read late-bound);
    ''' the scan button acquires the chosen one and shows it. OK with an acquired image sets
    ''' bSeleziona, ScannedImage (a JPEG bitmap in memory, ready to Save) and FileName (without
    ''' extension, as edited in the box).
    ''' </summary>
    Public Class Scan
        Inherits Form

        ''' <summary>
        ''' The caller's settings object; only its PercorsoDati is read.
        ''' </summary>
        Public Property ConfigurazioniSoftware As Object
        Public Property TextForm As String = String.Empty
        Public Property TextSource As String = String.Empty
        Public Property TextScan As String = String.Empty
        ''' <summary>
        ''' Suggested file name without extension; on OK the name typed in the box.
        ''' </summary>
        Public Property FileName As String = String.Empty
        Public Property bSeleziona As Boolean
        Public Property ScannedImage As Image

        Private ReadOnly lblSource As New Label With {.AutoSize = True}
        Private ReadOnly cmbSource As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 260}
        Private WithEvents btnScan As New Button With {.AutoSize = True}
        Private ReadOnly picScan As New PictureBox With {.SizeMode = PictureBoxSizeMode.Zoom, .BorderStyle = BorderStyle.FixedSingle, .Size = New Size(360, 360)}
        Private ReadOnly txtFileName As New TextBox With {.Width = 300}
        Private ReadOnly lblEstensione As New Label With {.AutoSize = True, .Text = ".jpg"}
        Private WithEvents btnOK As New Button With {.Text = "OK", .AutoSize = True}
        Private WithEvents btnAnnulla As New Button With {.Text = "Annulla", .AutoSize = True}

        Private Sub Scan_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
            Me.Text = Me.TextForm
            Me.FormBorderStyle = FormBorderStyle.FixedDialog
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.StartPosition = FormStartPosition.CenterScreen
            Me.lblSource.Text = Me.TextSource
            Me.btnScan.Text = Me.TextScan
            Me.txtFileName.Text = Me.FileName
            Me.Controls.AddRange(New Control() {Me.lblSource, Me.cmbSource, Me.btnScan, Me.picScan, Me.txtFileName, Me.lblEstensione, Me.btnOK, Me.btnAnnulla})
            Me.CancelButton = Me.btnAnnulla

            ' Sources: the image files of the stand-in folder, by name.
            Dim Cartella As String = CStr(Me.ConfigurazioniSoftware.PercorsoDati) & "Scanner"
            If IO.Directory.Exists(Cartella) Then
                For Each Percorso As String In IO.Directory.GetFiles(Cartella).OrderBy(Function(p) p, StringComparer.OrdinalIgnoreCase)
                    If {".jpg", ".jpeg", ".png", ".bmp"}.Contains(IO.Path.GetExtension(Percorso).ToLowerInvariant) Then Me.cmbSource.Items.Add(New Sorgente(Percorso))
                Next
            End If
            If Me.cmbSource.Items.Count > 0 Then Me.cmbSource.SelectedIndex = 0
            Me.btnScan.Enabled = Me.cmbSource.Items.Count > 0
            Me.btnOK.Enabled = False

            ' Rows: source and scan button, picture, file name, OK and Annulla at the right.
            Me.lblSource.Location = New Point(10, 14)
            Me.cmbSource.Location = New Point(Me.lblSource.Right + 8, 10)
            Me.btnScan.Location = New Point(Me.cmbSource.Right + 8, 9)
            Dim Destra As Integer = Math.Max(Me.btnScan.Right, 10 + Me.picScan.Width)
            Me.picScan.Bounds = New Rectangle(10, Math.Max(Me.cmbSource.Bottom, Me.btnScan.Bottom) + 10, Destra - 10, Me.picScan.Height)
            Me.txtFileName.Location = New Point(10, Me.picScan.Bottom + 10)
            Me.lblEstensione.Location = New Point(Me.txtFileName.Right + 2, Me.txtFileName.Top + 3)
            Me.btnAnnulla.Location = New Point(Destra - Me.btnAnnulla.Width, Me.txtFileName.Bottom + 12)
            Me.btnOK.Location = New Point(Me.btnAnnulla.Left - Me.btnOK.Width - 10, Me.btnAnnulla.Top)
            Me.ClientSize = New Size(Destra + 10, Me.btnAnnulla.Bottom + 10)
        End Sub

        ''' <summary>
        ''' "Acquires" the chosen file: read through memory (the file stays unlocked) and re-encoded
        ''' as a JPEG on white in a stream the image keeps, so ScannedImage.Save writes a JPEG.
        ''' </summary>
        Private Sub btnScan_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnScan.Click
            If Me.cmbSource.SelectedItem Is Nothing Then Exit Sub
            Dim Acquisita As Image
            Try
                Dim Jpeg As New IO.MemoryStream
                Using Flusso As New IO.MemoryStream(IO.File.ReadAllBytes(DirectCast(Me.cmbSource.SelectedItem, Sorgente).Percorso)),
                      Letta As Image = Image.FromStream(Flusso),
                      Copia As New Bitmap(Letta.Width, Letta.Height, Imaging.PixelFormat.Format24bppRgb)
                    Using g As Graphics = Graphics.FromImage(Copia)
                        g.Clear(Color.White)
                        g.DrawImage(Letta, 0, 0, Letta.Width, Letta.Height)
                    End Using
                    Copia.Save(Jpeg, Imaging.ImageFormat.Jpeg)
                End Using
                Jpeg.Position = 0
                Acquisita = Image.FromStream(Jpeg)
            Catch ex As Exception When TypeOf ex Is ArgumentException OrElse TypeOf ex Is IO.IOException OrElse TypeOf ex Is OutOfMemoryException OrElse TypeOf ex Is UnauthorizedAccessException
                MessageBox.Show(ex.Message, Me.TextForm, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End Try
            Me.picScan.Image = Acquisita
            If Me.ScannedImage IsNot Nothing Then Me.ScannedImage.Dispose()
            Me.ScannedImage = Acquisita
            Me.btnOK.Enabled = True
        End Sub

        ''' <summary>
        ''' Needs an acquired image and a file name.
        ''' </summary>
        Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
            If Me.ScannedImage Is Nothing OrElse Me.txtFileName.Text.Trim.Length = 0 Then
                Me.txtFileName.Focus()
                Exit Sub
            End If
            Me.FileName = Me.txtFileName.Text.Trim
            Me.bSeleziona = True
            Me.Close()
        End Sub

        Private Sub btnAnnulla_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAnnulla.Click
            Me.bSeleziona = False
            Me.Close()
        End Sub

        ''' <summary>
        ''' A source of the combo: a file, listed by its name.
        ''' </summary>
        Private Class Sorgente
            Public ReadOnly Percorso As String
            Public Sub New(ByVal Percorso As String)
                Me.Percorso = Percorso
            End Sub
            Public Overrides Function ToString() As String
                Return IO.Path.GetFileName(Percorso)
            End Function
        End Class

    End Class

End Namespace
