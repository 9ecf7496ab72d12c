Imports Configurazioni

Public Class CostoRicavoGestione
    Inherits Configurazioni.MyForm


#Region "Dichiarazioni"
    ''' <summary>
    ''' ConfigurazioniSoftware must be assigned by the caller before the form loads, because
    ''' Form_Load, DefinizioneGrid and ConfiguraOggetti all read it, and Form_Load hands it on to
    ''' GestioneCommesse before the job orders are loaded.
    ''' </summary>
    Public Property ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware


#Region "Pannello Avanzate"

    ''' <summary>
    ''' Holds the insertion-type combo and the job-order combo; it shares the start date's row and
    ''' ConfiguraOggetti places it just to the right of txtDataDa.
    ''' </summary>
    Private ReadOnly panelAvanzate As New MyPanel

    Private ReadOnly lblDataDa As New MyLabel(1)

    Private ReadOnly txtDataDa As New MyDateBox

    Private ReadOnly cmbTipoInserimento As New MyComboBox(1)

    Private ReadOnly cmbCommesse As New MyComboBox(1)

    Private ReadOnly lblOrari As New MyLabel(1)

    ''' <summary>
    ''' One-row table behind the grid: a hidden ID column plus a Costo_&lt;code&gt; and a
    ''' Ricavo_&lt;code&gt; Double column per schedule; btnOK_Click recovers the schedule code from
    ''' these column names.
    ''' </summary>
    Private ReadOnly dtOrari As New DataTable

    Private ReadOnly gridOrari As New MyDataGrid

    Private ReadOnly gridOrari_colID As New MyDataGridNumericColumn

#End Region

#Region "ToolBar"

    Private ReadOnly tlbStandard As New MyToolBar

    Private ReadOnly tlbBtnHelp As New MyToolBarButton

#End Region

    ''' <summary>
    ''' Supplies the job-order list bound to cmbCommesse, once Form_Load has given it
    ''' ConfigurazioniSoftware.
    ''' </summary>
    Private ReadOnly GestioneCommesse As New Configurazioni.Commesse

    Private ReadOnly btnOK As New MyButton(1)

    Private ReadOnly btnAnnulla As New MyButton(1)
    ''' <summary>
    ''' Set only by btnOK_Click after CostiRicavi has been rebuilt, so it stays False on cancel, on
    ''' closing the window, or when OK is refused.
    ''' </summary>
    Public Property HasSaved As Boolean = False
    ''' <summary>
    ''' Must be set before the form loads; DefinizioneGrid builds one cost/revenue pair per item,
    ''' and the item count picks the column width.
    ''' </summary>
    Public Property OrariConfiguratiInArchivio As List(Of OrarioConfigurazioneClass)
    ''' <summary>
    ''' Both input and output: on load the first entry supplies the start date and job order, and
    ''' entries whose OrarioID matches a schedule's Codice prefill that schedule's cells; on OK it
    ''' is replaced by a new list holding only schedules with a positive cost or revenue.
    ''' </summary>
    Public Property CostiRicavi As New List(Of CostoRicavoClass)
#End Region


#Region "Form Load"

    ''' <summary>
    ''' Controls first receive row and column positions and are added; ConfiguraOggetti then
    ''' measures and places them all, so it has to come after every control exists.
    ''' </summary>
    Private Sub Form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        AddHandler Me.tlbStandard.ButtonClick, AddressOf Me.tlbStandard_ButtonClick

        ' Attached before cmbTipoInserimento gets its DataSource and SelectedValue, so those
        ' assignments, and the job-order preset below, already drive cmbCommesse visibility
        ' through this handler.
        AddHandler Me.cmbTipoInserimento.SelectedValueChanged, AddressOf Me.cmbTipoInserimento_SelectedValueChanged
        AddHandler btnOK.Click, AddressOf Me.btnOK_Click
        AddHandler btnAnnulla.Click, AddressOf Me.btnAnnulla_Click


        Me.Visible = False

        ConfigurazioniSoftware.DefinizioneObjStd(Me, "")

        Me.Text = ConfigurazioniSoftware.DescrizioniInLingua(845) & " (" & ConfigurazioniSoftware.DescrizioniInLingua(1) & " " & ConfigurazioniSoftware.Constants.Application.Versione & ")"
        GestioneCommesse.ConfigurazioniSoftware = ConfigurazioniSoftware
        '-------------------------------------------
        ' DEFINISCO I BOTTONI DELLA TOOL BAR
        '-------------------------------------------
        With tlbStandard
            .Buttons.Add(tlbBtnHelp)

            .ImageList = ConfigurazioniSoftware.imlStandard

            With tlbBtnHelp
                .ImageKey = "HELP"
                .IndiceDescrizione = 3
                .Tag = "HELP"
            End With
        End With
        Me.Controls.Add(tlbStandard)
        '------------------------------------------------------
        With lblDataDa
            .IndiceDescrizione = 849
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        Me.Controls.Add(lblDataDa)

        With txtDataDa
            .PosizioneRiga = lblDataDa.PosizioneRiga
            .PosizioneColonna = 2
            ' With no entries passed in, the date defaults to 1 January 2000; otherwise only the
            ' first entry's DataDa is read.
            If Me.CostiRicavi.Count = 0 Then
                .Value = New Date(2000, 1, 1)
            Else
                .Value = Me.CostiRicavi.Item(0).DataDa
            End If
        End With
        Me.Controls.Add(txtDataDa)

        panelAvanzate.PosizioneRiga = txtDataDa.PosizioneRiga
        Me.Controls.Add(panelAvanzate)

        Dim listComboBox As List(Of GenericListClass)
        Dim genericClass As GenericListClass

        ' Two insertion types: ID 0 hides the job-order combo and ID 1 shows it, through
        ' cmbTipoInserimento_SelectedValueChanged.
        listComboBox = New List(Of GenericListClass)
        genericClass = New GenericListClass
        genericClass.ID = 0
        genericClass.Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(850)
        listComboBox.Add(genericClass)
        genericClass = New GenericListClass
        genericClass.ID = 1
        genericClass.Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(851)
        listComboBox.Add(genericClass)


        With cmbTipoInserimento
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Definisci_MaxLenght(15)
        End With
        panelAvanzate.Controls.Add(cmbTipoInserimento)
        With cmbTipoInserimento
            .DisplayMember = "Descrizione"
            .ValueMember = "ID"
            .DataSource = listComboBox
            .SelectedValue = 0
        End With

        With cmbCommesse
            .PosizioneRiga = cmbTipoInserimento.PosizioneRiga
            .PosizioneColonna = cmbTipoInserimento.PosizioneColonna + 1
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Definisci_MaxLenght(30)
            .Visible = False

        End With
        panelAvanzate.Controls.Add(cmbCommesse)
        With cmbCommesse
            .DisplayMember = "Descrizione"
            .ValueMember = "Codice"
            ' Bound on Codice, so SelectedValue is the job-order code that btnOK_Click casts to
            ' Integer; SelectedIndex -1 leaves the Text empty, which is what the OK check tests.
            .DataSource = Me.GestioneCommesse.Load("", False, False, Date.MinValue, False)
            .SelectedIndex = -1
        End With
        ' A first entry with CommessaID above zero opens the form in per-job-order mode with that
        ' job order selected; 0 or the -1 written by btnOK_Click in general mode keeps general
        ' mode.
        If Me.CostiRicavi.Count > 0 AndAlso Me.CostiRicavi.Item(0).CommessaID > 0 Then
            Me.cmbTipoInserimento.SelectedValue = 1
            Me.cmbCommesse.SelectedValue = Me.CostiRicavi.Item(0).CommessaID
            Me.cmbCommesse.Visible = True
        End If

        ' Must run before the buttons are placed, since btnOK's row is taken from
        ' gridOrari.PosizioneRiga.
        DefinizioneGrid()


        '---------------------------------------

        With btnOK
            .PosizioneRiga = Me.gridOrari.PosizioneRiga + 1
            .IndiceDescrizione = 17
        End With
        Me.Controls.Add(btnOK)

        With btnAnnulla
            .PosizioneRiga = btnOK.PosizioneRiga
            .IndiceDescrizione = 9
        End With
        Me.Controls.Add(btnAnnulla)


        ConfiguraOggetti()


        '-----------------------------------

        Me.Visible = True

    End Sub
#End Region

#Region "Form KeyPress,KeyDown,etc"

    Private Sub Form_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        ' Enter is converted into Tab, so pressing Enter moves focus to the next field.
        If e.KeyChar = ChrW(Keys.Enter) Then SendKeys.Send(ChrW(Keys.Tab))
    End Sub

    Private Sub Form_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            ' The help topic is chosen by the user's language; the toolbar's HELP button opens the
            ' same topics.
            Case ConfigurazioniSoftware.Constants.Key.Help

                If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    ConfigurazioniSoftware.Help_Avvia("Anagrafica Dipendenti")
                Else
                    ConfigurazioniSoftware.Help_Avvia("Employees File")
                End If
        End Select
    End Sub

    Private Sub Form_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Me.Dispose()
    End Sub

#End Region

#Region "Sizes handling"

    ''' <summary>
    ''' Once the standard layout has placed the controls, the right edge is taken as the furthest of
    ''' date box, grid and panel, and the buttons are right-aligned to it; e.g. with factor 1, date
    ''' box ending at 300, grid at 520 and panel at 480, Annulla ends at 520, OK sits 30 to its
    ''' left, and the form is 540 wide.
    ''' </summary>
    Private Sub ConfiguraOggetti()

        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        'OPZIONI AVANZATE

        panelAvanzate.Left = txtDataDa.Left + txtDataDa.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

        Dim QualeLeft As Integer
        QualeLeft = txtDataDa.Left + txtDataDa.Width

        If gridOrari.Left + gridOrari.Width > QualeLeft Then
            QualeLeft = gridOrari.Left + gridOrari.Width
        End If

        If panelAvanzate.Left + panelAvanzate.Width > QualeLeft Then QualeLeft = panelAvanzate.Left + panelAvanzate.Width

        btnAnnulla.Left = QualeLeft - btnAnnulla.Width
        btnOK.Left = btnAnnulla.Left - btnOK.Width - 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

        Me.Width = btnAnnulla.Left + btnAnnulla.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

        Me.Height = btnAnnulla.Top + btnAnnulla.Height + 45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo

        With Me.tlbStandard

            .ToolTip.Left = Me.Width - .ToolTip.Width
            .ToolTip.Height = .Height
        End With

        Call CenterToScreen()
    End Sub

#End Region

#Region "Button Annulla"

    Private Sub btnAnnulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

#End Region

    Private Sub DefinizioneGrid()
        ' Column width shrinks as schedules grow: up to 5 gives 60, 6–8 gives 40, 9–10 gives 35,
        ' more than 10 gives 20, then scaled by the screen factor; 7 schedules make fourteen
        ' columns of 40 each.
        Dim iLarghezzaColonneOrari As Integer = 60
        If Me.OrariConfiguratiInArchivio.Count > 10 Then
            iLarghezzaColonneOrari = 20
        ElseIf Me.OrariConfiguratiInArchivio.Count > 8 Then
            iLarghezzaColonneOrari = 35
        ElseIf Me.OrariConfiguratiInArchivio.Count > 5 Then
            iLarghezzaColonneOrari = 40
        End If
        ' Definisco tutte le colonne
        '-------------------------------------------
        Me.dtOrari.Columns.Add("ID", GetType(Integer))
        Dim indice As Integer = 0
        ' The single row exists before any schedule column, so each new column is first set to 0
        ' and then overwritten by a matching entry.
        Dim r As DataRow = Me.dtOrari.Rows.Add()
        Dim gridOrari_coColonneCosto As New List(Of MyDataGridNumericColumn)
        Dim gridOrari_coColonneRicavo As New List(Of MyDataGridNumericColumn)
        For Each item As OrarioConfigurazioneClass In Me.OrariConfiguratiInArchivio
            Dim dcCostoTemp As Configurazioni.MyDataGridNumericColumn
            Dim dcRicavoTemp As Configurazioni.MyDataGridNumericColumn
            Me.dtOrari.Columns.Add("Costo_" & item.Codice.ToString.Trim, GetType(Double))
            Me.dtOrari.Columns.Add("Ricavo_" & item.Codice.ToString.Trim, GetType(Double))
            r.Item("Costo_" & item.Codice.ToString.Trim) = 0
            r.Item("Ricavo_" & item.Codice.ToString.Trim) = 0
            ' Every entry is scanned, so when several share one OrarioID the last one's cost and
            ' revenue end up in the row.
            For Each obj As CostoRicavoClass In Me.CostiRicavi
                If obj.OrarioID = item.Codice Then
                    r.Item("Costo_" & item.Codice.ToString.Trim) = obj.Costo
                    r.Item("Ricavo_" & item.Codice.ToString.Trim) = obj.Ricavo
                End If
            Next obj
            dcCostoTemp = New MyDataGridNumericColumn
            With dcCostoTemp
                .IndiceDescrizione = 846
                .DataField = "Costo_" & item.Codice.ToString.Trim
                .Definisci_Limiti(99999, 0, 2)
                .Width = iLarghezzaColonneOrari * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
                ' Schedule n, counted from 1, gets split n for both of its columns; split 0,
                ' present from the start, receives only the hidden ID column.
                .Split = indice + 1
            End With
            gridOrari_coColonneCosto.Add(dcCostoTemp)

            dcRicavoTemp = New MyDataGridNumericColumn
            With dcRicavoTemp
                .IndiceDescrizione = 847
                .DataField = "Ricavo_" & item.Codice.ToString.Trim
                .Definisci_Limiti(99999, 0, 2)
                .Width = iLarghezzaColonneOrari * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
                .Split = indice + 1
            End With
            gridOrari_coColonneRicavo.Add(dcRicavoTemp)

            indice = indice + 1
            ' indice is always at least 1 here, so a split is inserted on every pass and then
            ' captioned with the schedule's Descrizione; three schedules leave splits 1 to 3.
            If indice > 0 Then Me.gridOrari.InsertHorizontalSplit(indice)
            Me.gridOrari.Splits.Item(indice).CaptionStyle.HorizontalAlignment = C1.Win.C1TrueDBGrid.AlignHorzEnum.Center
            Me.gridOrari.Splits.Item(indice).Caption = item.Descrizione

        Next

        With Me.gridOrari_colID
            .DataField = "ID"
            .Visibile = False
        End With

        'Imposto le proprietà della griglia
        '--------------------------------------
        With Me.gridOrari

            .AllowAddNew = False
            .AllowColMove = False
            .AllowColSelect = False
            .MaxRow = 3

            .PosizioneRiga = Me.panelAvanzate.PosizioneRiga + 1
            .PosizioneColonna = Me.lblDataDa.PosizioneColonna

            .Columns.Add(Me.gridOrari_colID)

            For Each obj As MyDataGridNumericColumn In gridOrari_coColonneCosto
                .Columns.Add(obj)
                ' Each schedule split has its scroll bars removed; the Ricavo loop repeats this on
                ' the same split.
                .Splits.Item(obj.Split).HScrollBar.Style = C1.Win.C1TrueDBGrid.ScrollBarStyleEnum.None
                .Splits.Item(obj.Split).VScrollBar.Style = C1.Win.C1TrueDBGrid.ScrollBarStyleEnum.None
            Next
            For Each obj As MyDataGridNumericColumn In gridOrari_coColonneRicavo
                .Columns.Add(obj)
                .Splits.Item(obj.Split).HScrollBar.Style = C1.Win.C1TrueDBGrid.ScrollBarStyleEnum.None
                .Splits.Item(obj.Split).VScrollBar.Style = C1.Win.C1TrueDBGrid.ScrollBarStyleEnum.None
            Next
        End With
        Me.Controls.Add(Me.gridOrari)

        ' Binding comes last and holds the fields, so the grid keeps the columns and splits
        ' defined above instead of generating its own from dtOrari.
        Me.gridOrari.SetDataBinding(dtOrari, String.Empty, True)
    End Sub

    Private Sub cmbTipoInserimento_SelectedValueChanged(sender As Object, e As EventArgs)
        ' A Nothing value is ignored and leaves visibility unchanged.
        If Me.cmbTipoInserimento.SelectedValue IsNot Nothing Then
            If CInt(Me.cmbTipoInserimento.SelectedValue) = 0 Then
                Me.cmbCommesse.Visible = False
            Else
                Me.cmbCommesse.Visible = True
            End If
        End If
    End Sub

    Private Sub tlbStandard_ButtonClick(sender As Object, e As ToolBarButtonClickEventArgs)
        ' Buttons are told apart by Tag; HELP is the only one added.
        Select Case e.Button.Tag.ToString
            Case "HELP"

                If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    ConfigurazioniSoftware.Help_Avvia("Anagrafica Dipendenti")
                Else
                    ConfigurazioniSoftware.Help_Avvia("Employees File")
                End If
        End Select
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs)
        ' In per-job-order mode with no job order chosen, OK does nothing: the form stays open and
        ' HasSaved stays False.
        If CInt(Me.cmbTipoInserimento.SelectedValue) > 0 AndAlso Me.cmbCommesse.Text.Length = 0 Then
            Exit Sub
        End If

        ' Commits the cell still being edited into dtOrari, so row 0 below holds what is on
        ' screen.
        Me.gridOrari.UpdateData()
        Me.dtOrari.AcceptChanges()
        Dim rowTemp As DataRow = Me.dtOrari.Rows(0)
        Me.CostiRicavi = New List(Of CostoRicavoClass)
        Dim crTemp As CostoRicavoClass
        Dim controlloCostoRicavoInserito As Boolean = False
        ' Only Costo_ columns start a pass, and each pass reads both cells of its schedule, so a
        ' schedule yields at most one entry; the ID and Ricavo columns are passed over.
        For Each col As DataColumn In Me.dtOrari.Columns
            If col.ColumnName.StartsWith("Costo") Then
                '-----------------------------------------
                controlloCostoRicavoInserito = False
                crTemp = New CostoRicavoClass
                crTemp.DataDa = Me.txtDataDa.Value
                ' cmbCommesse visibility reflects the insertion type, so general mode stores -1
                ' and per-job-order mode stores the selected code.
                If Me.cmbCommesse.Visible Then
                    crTemp.CommessaID = CInt(Me.cmbCommesse.SelectedValue)
                Else
                    crTemp.CommessaID = -1
                End If


                ' The schedule code is the text after the underscore: "Costo_12" gives OrarioID
                ' 12, which then reads Costo_12 and Ricavo_12; the code must therefore be an
                ' integer.
                crTemp.OrarioID = Integer.Parse(col.ColumnName.Split("_"c)(1))
                '-----------------------------------------
                If rowTemp.Item("Costo_" & crTemp.OrarioID) IsNot DBNull.Value AndAlso CDbl(rowTemp.Item("Costo_" & crTemp.OrarioID)) > 0 Then
                    crTemp.Costo = CDbl(rowTemp.Item("Costo_" & crTemp.OrarioID))
                    controlloCostoRicavoInserito = True
                End If
                '-----------------------------------------
                If rowTemp.Item("Ricavo_" & crTemp.OrarioID) IsNot DBNull.Value AndAlso CDbl(rowTemp.Item("Ricavo_" & crTemp.OrarioID)) > 0 Then
                    crTemp.Ricavo = CDbl(rowTemp.Item("Ricavo_" & crTemp.OrarioID))
                    controlloCostoRicavoInserito = True
                End If
                '-----------------------------------------
                If controlloCostoRicavoInserito Then Me.CostiRicavi.Add(crTemp)
            End If
        Next
        ' Set before Close, so the caller can rely on CostiRicavi whenever HasSaved is True.
        Me.HasSaved = True
        Me.Cursor = Cursors.Default

        Me.Close()
    End Sub

End Class
