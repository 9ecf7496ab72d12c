''' <summary>
''' Builds and runs the badge print dialog in code. Form_Load creates every control, fills the sort
''' and template combos and loads the employee tree, and ConfiguraOggetti then places the controls
''' relative to one another. The ConfigurazioniSoftware property must be set before the form loads,
''' because Load reads texts, paths, options and screen factors from it and passes it to
''' GestioneDipendenti. Choosing the selection option shows the sort combo and the tree. Changing
''' the sort rebuilds the tree, and clicks toggle ON/OFF image keys that serve as check marks. On OK
''' the template choice is saved, and the checked or all employee codes are collected from the tree
''' and passed with the chosen folder to the PDF export dialog, after which the form closes.
''' </summary>
Public Class StampaParametri
    Inherits Configurazioni.MyForm

    Public Property ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware

    Private ReadOnly GestioneDipendenti As New Configurazioni.Dipendenti

    Private Sub Form_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' The handlers are attached before the controls are filled, so setting the sort combo's
        ' DataSource and SelectedValue further down can already reach
        ' cmbOrdinamento_SelectedValueChanged and fill the tree.
        AddHandler optAll.CheckedChanged, AddressOf optStampe_CheckedChanged
        AddHandler optSeleziona.CheckedChanged, AddressOf optStampe_CheckedChanged
        AddHandler cmbOrdinamento.SelectedValueChanged, AddressOf cmbOrdinamento_SelectedValueChanged
        AddHandler tvwDipendenti.NodeMouseClick, AddressOf tvwDipendenti_NodeMouseClick

        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click
        AddHandler btnOK.Click, AddressOf btnOK_Click

        ' The form stays hidden while controls are added and laid out, and is shown only at the
        ' end of Load.
        MyBase.Visible = False

        Call ConfigurazioniSoftware.DefinizioneObjStd(Me, "")

        Text = ConfigurazioniSoftware.DescrizioniInLingua(834) & " (" & ConfigurazioniSoftware.DescrizioniInLingua(1) & " " & ConfigurazioniSoftware.Constants.Application.Versione & ")"

        ' This must be set before FillTreeDipendenti runs, since that method loads the employees
        ' through GestioneDipendenti.
        GestioneDipendenti.ConfigurazioniSoftware = ConfigurazioniSoftware

        With panelTipo
            .PosizioneRiga = 1
            Controls.Add(panelTipo)
        End With

        ' This radio button sits inside panelTipo, so it forms its own group and stays checked
        ' independently of optAll and optSeleziona, which share the form as their container.
        With optTipoTesserino
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            .IndiceDescrizione = 837
            .Checked = True
            panelTipo.Controls.Add(optTipoTesserino)
        End With

        With optAll
            ' Rows are chained from the previous control, so moving one row shifts every control
            ' placed after it.
            .PosizioneRiga = panelTipo.PosizioneRiga + 1
            .PosizioneColonna = 1
            .IndiceDescrizione = 835
            .Checked = True
            Controls.Add(optAll)
        End With

        With optSeleziona
            .PosizioneRiga = optAll.PosizioneRiga + 1
            .PosizioneColonna = 1
            .IndiceDescrizione = 836
            .Checked = False
            Controls.Add(optSeleziona)
        End With

        With lblOrdinamento
            .IndiceDescrizione = 839
            .PosizioneRiga = optSeleziona.PosizioneRiga
            .Visible = False
            Controls.Add(lblOrdinamento)
        End With

        ' Each Key is an order-by fragment that FillTreeDipendenti appends after TipoAssunzione;
        ' for example, the first entry requests "TipoAssunzione,Cognome, Nome".
        Dim lst As New List(Of Configurazioni.GenericListClass)

        Dim VoceOrdinamento As New Configurazioni.GenericListClass
        VoceOrdinamento.Key = "Cognome, Nome"
        VoceOrdinamento.Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(816)
        lst.Add(VoceOrdinamento)

        VoceOrdinamento = New Configurazioni.GenericListClass
        VoceOrdinamento.Key = "DataAssunzione"
        VoceOrdinamento.Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(754)
        lst.Add(VoceOrdinamento)

        VoceOrdinamento = New Configurazioni.GenericListClass
        VoceOrdinamento.Key = "Codice"
        VoceOrdinamento.Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(50)
        lst.Add(VoceOrdinamento)

        With cmbOrdinamento
            .PosizioneRiga = lblOrdinamento.PosizioneRiga
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Width = 200 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            .Visible = False
            Controls.Add(cmbOrdinamento)
        End With

        With cmbOrdinamento
            .ValueMember = "Key"
            .DisplayMember = "Descrizione"
            .DataSource = lst
            ' The default sort is by surname then name, and the value must match one of the Keys
            ' above.
            .SelectedValue = "Cognome, Nome"
        End With

        'CARICO COMBO LOGO FIRMA
        With Me.lblLogoFirma
            .PosizioneRiga = Me.lblOrdinamento.PosizioneRiga + 1
            .Visible = False
            Me.Controls.Add(Me.lblLogoFirma)
        End With

        With Me.cmbLogoFirma
            .PosizioneRiga = Me.lblLogoFirma.PosizioneRiga
            .Width = 200 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Visible = False
            .Items.Add(String.Empty)
            Dim FilesLoghi() As String = IO.Directory.GetFiles(ConfigurazioniSoftware.PercorsoFilesLoghi)
            For Each sFile In FilesLoghi
                .Items.Add(IO.Path.GetFileName(sFile))
            Next
        End With
        Me.Controls.Add(Me.cmbLogoFirma)

        With Me.btnLogoFirma
            .PosizioneRiga = Me.lblLogoFirma.PosizioneRiga
            .AutoSize = True
            .Visible = False
            Me.Controls.Add(Me.btnLogoFirma)
        End With

        With lblTemplate
            .IndiceDescrizione = 841
            .PosizioneRiga = lblOrdinamento.PosizioneRiga + 1
            .PosizioneColonna = 1
            Controls.Add(lblTemplate)
        End With

        With cmbTemplate
            .PosizioneRiga = lblTemplate.PosizioneRiga
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Width = 300 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            ' The leading empty item lets the combo show no template when the saved option names a
            ' file that is not in the folder; the saved name is selected only when a file with
            ' exactly that name is found.
            .Items.Add(String.Empty)
            Dim FilesTemplate() As String = IO.Directory.GetFiles(ConfigurazioniSoftware.PercorsoFilesDoc)
            For Each sFile In FilesTemplate
                .Items.Add(IO.Path.GetFileName(sFile))
                If ConfigurazioniSoftware.CurrentOptions.DipendentiTesserino_Template = IO.Path.GetFileName(sFile) Then
                    .Text = ConfigurazioniSoftware.CurrentOptions.DipendentiTesserino_Template
                End If
            Next
        End With
        Controls.Add(cmbTemplate)

        With Me.tvwDipendenti
            .ImageList = ConfigurazioniSoftware.imlCheck
            .Height = 420 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            .Visible = False
            Controls.Add(Me.tvwDipendenti)
        End With

        ' This call fills the tree even if the combo events above did not fire. It leaves the tree
        ' visible, which ConfiguraOggetti undoes.
        FillTreeDipendenti()

        With lblPath
            .IndiceDescrizione = 842
            Controls.Add(lblPath)
        End With

        With txtPath
            .Width = 300 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            ' The box is disabled, so the folder can only be changed through btnPath, and this
            ' initial value becomes SavingPath if the user never browses.
            .Text = ConfigurazioniSoftware.PercorsoFilesPdf
            .Enabled = False
            Controls.Add(txtPath)
        End With

        With btnPath
            .IndiceDescrizione = 843
            .AutoSize = True
            Controls.Add(btnPath)
        End With

        btnOK.IndiceDescrizione = 17
        Controls.Add(btnOK)

        With btnAnnulla
            .IndiceDescrizione = 9
            .PosizioneRiga = btnOK.PosizioneRiga
            Controls.Add(btnAnnulla)
        End With

        ConfiguraOggetti()

        MyBase.Visible = True
    End Sub

    ''' <summary>
    ''' Enter is answered by sending Tab, which moves focus to the next control.
    ''' </summary>
    Private Sub Stampe_KeyPress(sender As System.Object, e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        If e.KeyChar = ChrW(Keys.Enter) Then
            SendKeys.Send(ChrW(Keys.Tab))
        End If
    End Sub

    Private Sub Stampe_FormClosing(sender As System.Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Me.Dispose()
    End Sub

    Private Sub ConfiguraOggetti()
        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        ' FillTreeDipendenti ends by making the tree visible, but at start the all-employees
        ' option is checked, so the tree is hidden again here.
        tvwDipendenti.Visible = False

        Me.panelTipo.Left = Me.lblTemplate.Left

        ' Horizontal gaps scale with the screen width factor; at a factor of 1 the gap is 10
        ' pixels.
        Me.lblOrdinamento.Left = Me.optSeleziona.Left + Me.optSeleziona.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        Me.cmbOrdinamento.Left = Me.lblOrdinamento.Left + Me.lblOrdinamento.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        Me.cmbTemplate.Left = Me.lblTemplate.Left + Me.lblTemplate.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

        'LogoFirma
        Me.lblLogoFirma.Left = Me.lblOrdinamento.Left
        Me.cmbLogoFirma.Left = Me.lblLogoFirma.Left + Me.lblLogoFirma.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        Me.btnLogoFirma.Left = Me.cmbLogoFirma.Left + Me.cmbLogoFirma.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

        Me.tvwDipendenti.Left = Me.cmbTemplate.Left
        Me.tvwDipendenti.Width = Me.cmbTemplate.Width
        Me.tvwDipendenti.Top = Me.cmbTemplate.Top + Me.cmbTemplate.Height + 10 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo

        Me.lblPath.Top = Me.tvwDipendenti.Top + Me.tvwDipendenti.Height + 10 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
        ' This centres the text box vertically on the label: with a label 23 high and a box 20
        ' high the offset is 1.5, and the sum is rounded to even when stored in the Integer Top.
        Me.txtPath.Top = Me.lblPath.Top + (Me.lblPath.Height - Me.txtPath.Height) / 2
        Me.btnPath.Top = Me.lblPath.Top + (Me.lblPath.Height - Me.btnPath.Height) / 2

        Me.lblPath.Left = Me.panelTipo.Left
        Me.txtPath.Left = Me.lblPath.Left + Me.lblPath.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        Me.btnPath.Left = Me.txtPath.Left + Me.txtPath.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

        ' This is the right edge of the widest row among the tree, the sort combo and the path
        ' button; the buttons are right-aligned to it, and the form width follows from it.
        Dim MaxRight As Integer = Me.tvwDipendenti.Left + Me.tvwDipendenti.Width
        If Me.cmbOrdinamento.Left + Me.cmbOrdinamento.Width > MaxRight Then MaxRight = Me.cmbOrdinamento.Left + Me.cmbOrdinamento.Width
        If Me.btnPath.Left + Me.btnPath.Width > MaxRight Then MaxRight = Me.btnPath.Left + Me.btnPath.Width

        Me.btnAnnulla.Top = Me.txtPath.Top + Me.txtPath.Height + 20 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
        Me.btnAnnulla.Left = MaxRight - Me.btnAnnulla.Width
        Me.btnOK.Top = Me.btnAnnulla.Top
        Me.btnOK.Left = Me.btnAnnulla.Left - Me.btnOK.Width - 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

        ' The form size is the Annulla button's bottom-right corner plus a margin, so the form
        ' grows with whatever the layout above produced.
        Me.Width = Me.btnAnnulla.Left + Me.btnAnnulla.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        Me.Height = Me.btnAnnulla.Top + Me.btnAnnulla.Height + 45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo

        MyBase.CenterToScreen()

    End Sub

    ''' <summary>
    ''' Both selection options share this handler, and the sort controls and the tree are shown only
    ''' while optSeleziona is checked.
    ''' </summary>
    Private Sub optStampe_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        Me.lblOrdinamento.Visible = Me.optSeleziona.Checked
        Me.cmbOrdinamento.Visible = Me.optSeleziona.Checked
        Me.tvwDipendenti.Visible = Me.optSeleziona.Checked
    End Sub

    Private Sub cmbOrdinamento_SelectedValueChanged(sender As Object, e As System.EventArgs)
        Me.FillTreeDipendenti()
    End Sub

    ''' <summary>
    ''' Rebuilds the tree in two levels: one node per hiring type, tagged with the type, and under
    ''' it one node per employee, tagged with the employee's Codice. Nothing happens while the sort
    ''' combo has no value.
    ''' </summary>
    Private Sub FillTreeDipendenti()
        If Me.cmbOrdinamento.SelectedValue IsNot Nothing Then
            Me.Cursor = Cursors.WaitCursor
            tvwDipendenti.Visible = False
            tvwDipendenti.Nodes.Clear()

            Dim PrevTipoAssunzione = -1
            Dim NodeTipoAssunzione As New Windows.Forms.TreeNode
            Dim NodeDipendente As New Windows.Forms.TreeNode
            ' Results are ordered by TipoAssunzione first, so each type arrives as one unbroken
            ' run, and a new group node is added whenever the type differs from the previous one.
            ' With types 1, 1, 2 this gives two groups holding two employees and one. Starting
            ' from -1 makes the first employee always open a group unless its type is -1.
            For Each Dipendente In GestioneDipendenti.Load("TipoAssunzione," & Me.cmbOrdinamento.SelectedValue.ToString)
                If PrevTipoAssunzione <> Dipendente.TipoAssunzione Then
                    PrevTipoAssunzione = Dipendente.TipoAssunzione
                    NodeTipoAssunzione = tvwDipendenti.Nodes.Add(ConfigurazioniSoftware.GetDipendenteTipoAssunzioneDescription(PrevTipoAssunzione))
                    NodeTipoAssunzione.Tag = PrevTipoAssunzione
                    ' Every node starts unchecked, and the ON/OFF image keys are the only record
                    ' of the selection.
                    NodeTipoAssunzione.SelectedImageKey = "OFF"
                    NodeTipoAssunzione.ImageKey = "OFF"
                End If

                NodeDipendente = NodeTipoAssunzione.Nodes.Add(Dipendente.NomeCompleto)
                NodeDipendente.SelectedImageKey = "OFF"
                NodeDipendente.ImageKey = "OFF"
                NodeDipendente.Tag = Dipendente.Codice
            Next

            tvwDipendenti.ExpandAll()
            tvwDipendenti.Visible = True
            Me.Cursor = Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Flips the clicked node between OFF and ON and copies its new key down to its children and
    ''' grandchildren. Clicking a group therefore sets all its employees to the group's new state,
    ''' while clicking an employee changes only that employee and leaves the group icon as it is.
    ''' </summary>
    Private Sub tvwDipendenti_NodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs)
        Dim ActualNode As Windows.Forms.TreeNode = e.Node
        If ActualNode.ImageKey = "OFF" Then
            ActualNode.ImageKey = "ON"
            ActualNode.SelectedImageKey = "ON"
        ElseIf ActualNode.ImageKey = "ON" Then
            ActualNode.ImageKey = "OFF"
            ActualNode.SelectedImageKey = "OFF"
        End If
        For Each ChildNode As Windows.Forms.TreeNode In ActualNode.Nodes
            ChildNode.ImageKey = ActualNode.ImageKey
            ChildNode.SelectedImageKey = ActualNode.ImageKey
            For Each GrandChildNode As Windows.Forms.TreeNode In ChildNode.Nodes
                GrandChildNode.ImageKey = ActualNode.ImageKey
                GrandChildNode.SelectedImageKey = ActualNode.ImageKey
            Next
        Next
    End Sub

    Private Sub btnPath_Click(sender As Object, e As System.EventArgs) Handles btnPath.Click
        Dim fb As New System.Windows.Forms.FolderBrowserDialog
        With fb
            .SelectedPath = Me.ConfigurazioniSoftware.PercorsoFilesPdf
            .ShowNewFolderButton = True
            If .ShowDialog = System.Windows.Forms.DialogResult.OK Then
                ' The trailing backslash makes SavingPath end with a separator.
                txtPath.Text = .SelectedPath & "\"
            End If

        End With
        fb.Dispose()
    End Sub

    Private Sub btnAnnulla_Click(sender As System.Object, e As System.EventArgs)
        Me.Close()
    End Sub

    Private Sub btnOK_Click(sender As System.Object, e As System.EventArgs)
        ' The chosen template is stored in the options before export, so Form_Load preselects it
        ' next time.
        Dim op As Configurazioni.Opzioni = Me.ConfigurazioniSoftware.CurrentOptions
        op.DipendentiTesserino_Template = Me.cmbTemplate.Text
        op.Save()

        Dim ListaCod As New List(Of Integer)
        ' Codes are read only from second-level nodes, in tree order, so the IDs follow the chosen
        ' sort within each hiring type. With the selection option only nodes marked ON count;
        ' otherwise every employee in the tree is taken, whatever its mark.
        If optSeleziona.Checked = True Then
            For Each NodeTipoAssunzione As System.Windows.Forms.TreeNode In tvwDipendenti.Nodes
                For Each NodeDip As System.Windows.Forms.TreeNode In NodeTipoAssunzione.Nodes
                    If NodeDip.Tag IsNot Nothing AndAlso NodeDip.ImageKey = "ON" Then
                        ListaCod.Add(CType(NodeDip.Tag, Integer))
                    End If
                Next
            Next
        Else
            For Each NodeTipoAssunzione As System.Windows.Forms.TreeNode In tvwDipendenti.Nodes
                For Each NodeDip As System.Windows.Forms.TreeNode In NodeTipoAssunzione.Nodes
                    If NodeDip.Tag IsNot Nothing Then
                        ListaCod.Add(CType(NodeDip.Tag, Integer))
                    End If
                Next
            Next
        End If

        ' This form is hidden while the export dialog runs modally, and it is closed once that
        ' dialog returns.
        MyBase.Visible = False
        Dim ExportData As New WordExport.ExportData() With {
            .ConfigurazioniSoftware = ConfigurazioniSoftware,
            .ExportTemplate = WordExport.constExportTemplate.Dipendenti_Tesserino,
            .ExportFormat = WordExport.constExportFormat.Pdf,
            .IDs = ListaCod,
            .SavingPath = txtPath.Text
        }
        ExportData.ShowDialog()
        Me.Cursor = Cursors.Default

        Me.Close()
    End Sub

End Class
