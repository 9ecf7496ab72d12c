Imports Configurazioni

Public Class OrarioResiduoGestione
    Inherits Configurazioni.MyForm

    ''' <summary>
    ''' Must be assigned before the form loads, because Form_Load and every later handler read
    ''' texts, images, screen scale factors and help settings through it.
    ''' </summary>
    Private _ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware

    Private ReadOnly panelAvanzate As New Configurazioni.MyPanel
    Private ReadOnly lblDataDa As New Configurazioni.MyLabel(1)
    Private ReadOnly lblDataA As New Configurazioni.MyLabel(1)
    Private ReadOnly txtDataDa As New Configurazioni.MyDateBox
    Private ReadOnly txtDataA As New Configurazioni.MyDateBox
    Private WithEvents cmbTipoInserimento As New Configurazioni.MyComboBox(1)
    Private ReadOnly txtRipetizioniNumero As New Configurazioni.MyNumericBox
    Private ReadOnly cmbRipetizioniTempo As New Configurazioni.MyComboBox(1)
    Private ReadOnly lblOrari As New Configurazioni.MyLabel(1)
    ''' <summary>
    ''' Holds a single data row whose columns are generated per configured time type in
    ''' DefinizioneGrid; the grid edits it and btnOK_Click reads the values back from it.
    ''' </summary>
    Private dtOrari As New DataTable
    Private ReadOnly gridOrari As New Configurazioni.MyDataGrid
    Private ReadOnly gridOrari_colID As New Configurazioni.MyDataGridNumericColumn
    Private WithEvents tlbStandard As New Configurazioni.MyToolBar
    Private ReadOnly tlbBtnHelp As New Configurazioni.MyToolBarButton
    Private WithEvents btnOK As New Configurazioni.MyButton(1)
    Private WithEvents btnAnnulla As New Configurazioni.MyButton(1)

    ''' <summary>
    ''' Set to True only at the end of a successful btnOK_Click, so a caller can tell OK from
    ''' Annulla or a closed window.
    ''' </summary>
    Private _HasSaved As Boolean = False
    ''' <summary>
    ''' Must hold the configured time types before the form loads: each one gets a set of grid
    ''' columns and a grid split, and each one yields a balance in every output period.
    ''' </summary>
    Private _OrariConfiguratiInArchivio As List(Of OrarioConfigurazioneClass)

    ''' <summary>
    ''' Read on load for its first element's dates and for any existing balances per time type, then
    ''' cleared when OK is confirmed, so callers read the results from RowResiduiList instead.
    ''' </summary>
    Private _RowResidui As List(Of OrarioResiduoClass)
    ''' <summary>
    ''' Filled by btnOK_Click with one entry per generated period, keyed 1, 2, 3 and so on in the
    ''' order the periods are enumerated; each value holds one balance per configured time type.
    ''' </summary>
    Public RowResiduiList As New Dictionary(Of Integer, List(Of OrarioResiduoClass))

    Public Property ConfigurazioniSoftware() As Configurazioni.ConfigurazioniSoftware
        Get
            Return _ConfigurazioniSoftware
        End Get
        Set(ByVal value As Configurazioni.ConfigurazioniSoftware)
            _ConfigurazioniSoftware = value
        End Set
    End Property

    Public Property HasSaved() As Boolean
        Get
            Return _HasSaved
        End Get
        Set(ByVal value As Boolean)
            _HasSaved = value
        End Set
    End Property
    Public Property OrariConfiguratiInArchivio() As List(Of OrarioConfigurazioneClass)
        Get
            Return _OrariConfiguratiInArchivio
        End Get
        Set(ByVal value As List(Of OrarioConfigurazioneClass))
            _OrariConfiguratiInArchivio = value
        End Set
    End Property
    Public Property RowResidui() As List(Of OrarioResiduoClass)
        Get
            Return _RowResidui
        End Get
        Set(ByVal value As List(Of OrarioResiduoClass))
            _RowResidui = value
        End Set
    End Property


    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The form stays hidden while its controls are created and positioned, and is shown again
        ' as the last step of this method.
        Me.Visible = False

        Me.ConfigurazioniSoftware.DefinizioneObjStd(Me, "")

        ' The caption joins description 769 with description 1 and the application version in
        ' brackets.
        Me.Text = Me.ConfigurazioniSoftware.DescrizioniInLingua(769) & " (" & Me.ConfigurazioniSoftware.DescrizioniInLingua(1) & " " & Me.ConfigurazioniSoftware.Constants.Application.Versione & ")"

        With Me.tlbStandard
            .Buttons.Add(Me.tlbBtnHelp)
            .ImageList = ConfigurazioniSoftware.imlStandard

            With Me.tlbBtnHelp
                .ImageKey = "HELP"
                .IndiceDescrizione = 3
                .Tag = "HELP"
            End With

            Me.Controls.Add(Me.tlbStandard)
        End With

        With Me.lblDataDa
            .IndiceDescrizione = 770
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            Me.Controls.Add(Me.lblDataDa)
        End With
        With Me.txtDataDa
            .PosizioneRiga = Me.lblDataDa.PosizioneRiga
            .PosizioneColonna = 2
            ' Requires RowResidui to hold at least one element. An unset start date
            ' (Date.MinValue) falls back to today.
            If Me.RowResidui(0).DataDa = Date.MinValue Then
                .Value = Now.Date
            Else
                .Value = Me.RowResidui(0).DataDa
            End If
            Me.Controls.Add(Me.txtDataDa)
        End With
        With Me.lblDataA
            .IndiceDescrizione = 771
            .PosizioneRiga = Me.lblDataDa.PosizioneRiga
            .PosizioneColonna = Me.txtDataDa.PosizioneColonna + 1
            Me.Controls.Add(Me.lblDataA)
        End With
        With Me.txtDataA
            .PosizioneRiga = Me.lblDataA.PosizioneRiga
            .PosizioneColonna = Me.lblDataA.PosizioneColonna + 1
            ' An unset end date falls back to 31 December of the current year, so a fresh entry
            ' covers from today to the year's end.
            If Me.RowResidui(0).DataA = Date.MinValue Then
                .Value = New Date(Now.Date.Year, 12, Date.DaysInMonth(Now.Date.Year, 12), New System.Globalization.GregorianCalendar())
            Else
                .Value = Me.RowResidui(0).DataA
            End If
            Me.Controls.Add(Me.txtDataA)
        End With

        Me.panelAvanzate.PosizioneRiga = Me.txtDataA.PosizioneRiga + 1
        Me.Controls.Add(Me.panelAvanzate)

        ' Entry types: ID 0 is a single period, ID 1 is a repeated entry; btnOK_Click branches on
        ' these IDs.
        Dim listComboBox As New List(Of Configurazioni.GenericListClass)
        Dim genericClass As Configurazioni.GenericListClass
        genericClass = New Configurazioni.GenericListClass
        With genericClass
            .ID = 0
            .Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(772)
        End With
        listComboBox.Add(genericClass)
        genericClass = New Configurazioni.GenericListClass
        With genericClass
            .ID = 1
            .Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(773)
        End With
        listComboBox.Add(genericClass)

        With Me.cmbTipoInserimento
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Definisci_MaxLenght(15)
            Me.panelAvanzate.Controls.Add(Me.cmbTipoInserimento)
        End With
        With Me.cmbTipoInserimento
            .DisplayMember = "Descrizione"
            .ValueMember = "ID"
            .DataSource = listComboBox
            ' Starting on 0 makes the SelectedValueChanged handler hide the repetition controls,
            ' so the dialog opens in single-period mode.
            .SelectedValue = 0
        End With

        With Me.txtRipetizioniNumero
            .PosizioneRiga = cmbTipoInserimento.PosizioneRiga
            .PosizioneColonna = cmbTipoInserimento.PosizioneColonna + 1
            ' Holds the repetition step that btnOK_Click converts with CInt; the OK button does
            ' nothing in repeated mode while this box is empty.
            .Definisci_Limiti(999, 1, 0)
            Me.panelAvanzate.Controls.Add(Me.txtRipetizioniNumero)
        End With

        ' Repetition units: ID 0 adds days, ID 1 adds months and ID 2 adds years to each period
        ' start in btnOK_Click.
        listComboBox = New List(Of Configurazioni.GenericListClass)
        genericClass = New Configurazioni.GenericListClass
        With genericClass
            .ID = 0
            .Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(774)
        End With
        listComboBox.Add(genericClass)
        genericClass = New Configurazioni.GenericListClass
        With genericClass
            .ID = 1
            .Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(775)
        End With
        listComboBox.Add(genericClass)
        genericClass = New Configurazioni.GenericListClass
        With genericClass
            .ID = 2
            .Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(776)
        End With
        listComboBox.Add(genericClass)

        With Me.cmbRipetizioniTempo
            .PosizioneRiga = cmbTipoInserimento.PosizioneRiga
            .PosizioneColonna = txtRipetizioniNumero.PosizioneColonna + 1
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Definisci_MaxLenght(10)
            Me.panelAvanzate.Controls.Add(Me.cmbRipetizioniTempo)
        End With
        With Me.cmbRipetizioniTempo
            .DisplayMember = "Descrizione"
            .ValueMember = "ID"
            .DataSource = listComboBox
            ' Years is the default repetition unit.
            .SelectedValue = 2
        End With

        ' The grid is built after the panel because its row is set just below the panel, and
        ' before the buttons because their row is set just below the grid.
        Me.DefinizioneGrid()

        With Me.btnOK
            .PosizioneRiga = Me.gridOrari.PosizioneRiga + 1
            .IndiceDescrizione = 17
            Me.Controls.Add(Me.btnOK)
        End With
        With Me.btnAnnulla
            .PosizioneRiga = Me.btnOK.PosizioneRiga
            .IndiceDescrizione = 9
            Me.Controls.Add(Me.btnAnnulla)
        End With

        ' Runs last, when every control exists, because it measures their final positions to size
        ' and centre the form.
        Me.ConfiguraOggetti()

        Me.Visible = True

    End Sub


    ''' <summary>
    ''' Enter acts as Tab, moving the focus to the next control instead of triggering a button.
    ''' </summary>
    Private Sub Form_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        If e.KeyChar = ChrW(Keys.Enter) Then
            SendKeys.Send(ChrW(Keys.Tab))
        End If
    End Sub

    ''' <summary>
    ''' The help key opens the help topic in Italian or English according to the user's language,
    ''' the same choice the toolbar help button makes.
    ''' </summary>
    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Me.ConfigurazioniSoftware.Constants.Key.Help Then
            If Me.ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                Me.ConfigurazioniSoftware.Help_Avvia("Anagrafica Dipendenti")
            Else
                Me.ConfigurazioniSoftware.Help_Avvia("Employees File")
            End If
        End If
    End Sub

    Private Sub Form_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Me.Dispose()
    End Sub

    Private Sub ConfiguraOggetti()
        ' The measurements below are taken after this call, so they use whatever layout it applies
        ' to the controls.
        Call Me.ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        Me.panelAvanzate.Left = Me.lblDataDa.Left

        ' Finds the rightmost edge among the date row, the grid and the options panel so the
        ' buttons can line up with whichever is widest.
        Dim maxLeft As Integer = Me.txtDataA.Left + Me.txtDataA.Width

        If Me.gridOrari.Left + Me.gridOrari.Width > maxLeft Then
            maxLeft = Me.gridOrari.Left + Me.gridOrari.Width
        End If
        If Me.panelAvanzate.Left + Me.panelAvanzate.Width > maxLeft Then
            maxLeft = Me.panelAvanzate.Left + Me.panelAvanzate.Width
        End If

        ' Annulla is right-aligned to that edge and OK sits to its left; the 30, 20 and 45 gaps
        ' are multiplied by the screen factors so spacing scales with the display.
        Me.btnAnnulla.Left = maxLeft - Me.btnAnnulla.Width
        Me.btnOK.Left = Me.btnAnnulla.Left - Me.btnOK.Width - 30 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        Me.Width = Me.btnAnnulla.Left + Me.btnAnnulla.Width + 20 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        Me.Height = Me.btnAnnulla.Top + Me.btnAnnulla.Height + 45 * Me.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo

        ' The toolbar tooltip is pinned to the form's right edge and given the toolbar's height,
        ' so it must follow the width set just above.
        Me.tlbStandard.ToolTip.Left = Me.Width - Me.tlbStandard.ToolTip.Width
        Me.tlbStandard.ToolTip.Height = Me.tlbStandard.Height

        Call Me.CenterToScreen()
    End Sub

    Private Sub btnAnnulla_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAnnulla.Click
        Me.Close()
    End Sub

    Private Sub DefinizioneGrid()

        ' Narrower fields when there are more time types keep the grid to a usable width: more
        ' than 10 types give 20, 9 or 10 give 35, 6 to 8 give 40, and up to 5 give 60, all times
        ' the screen width factor.
        Dim larghezzaCampo As Integer
        If Me.OrariConfiguratiInArchivio.Count > 10 Then
            larghezzaCampo = 20
        ElseIf Me.OrariConfiguratiInArchivio.Count > 8 Then
            larghezzaCampo = 35
        ElseIf Me.OrariConfiguratiInArchivio.Count > 5 Then
            larghezzaCampo = 40
        Else
            larghezzaCampo = 60
        End If

        ' The grid works on exactly one row; the ID column is bound but hidden.
        Me.dtOrari.Columns.Add("ID", GetType(Integer))

        Dim colIndex As Integer = 0
        ' Created before any per-type column exists; its cells are filled as the columns are added
        ' in the loop below.
        Dim rowOrari As DataRow = Me.dtOrari.Rows.Add()
        Dim gridOrari_colOrarioCodice_collection As New List(Of MyDataGridNumericColumn)
        Dim gridOrari_colGiorni_collection As New List(Of MyDataGridNumericColumn)
        Dim gridOrari_colOre_collection As New List(Of MyDataGridNumericColumn)
        Dim gridOrari_colMinuti_collection As New List(Of MyDataGridNumericColumn)
        ' Each time type at position k gets four columns suffixed _k (code, days, hours, minutes),
        ' all set to zero, then overwritten by any matching balance found in RowResidui. With
        ' three types the suffixes run _0, _1 and _2.
        For Each singleOrario As OrarioConfigurazioneClass In Me.OrariConfiguratiInArchivio

            Me.dtOrari.Columns.Add("OrarioCodice_" & colIndex.ToString.Trim, GetType(Integer))
            Me.dtOrari.Columns.Add("Giorni_" & colIndex.ToString.Trim, GetType(Double))
            Me.dtOrari.Columns.Add("Ore_" & colIndex.ToString.Trim, GetType(Integer))
            Me.dtOrari.Columns.Add("Minuti_" & colIndex.ToString.Trim, GetType(Integer))

            rowOrari("OrarioCodice_" & colIndex.ToString.Trim) = singleOrario.Codice
            rowOrari("Giorni_" & colIndex.ToString.Trim) = 0
            rowOrari("Ore_" & colIndex.ToString.Trim) = 0
            rowOrari("Minuti_" & colIndex.ToString.Trim) = 0

            ' Only the first balance whose OrarioCodice matches is copied into the row.
            For Each residuo As OrarioResiduoClass In Me.RowResidui
                If singleOrario.Codice = residuo.OrarioCodice Then
                    rowOrari("Giorni_" & colIndex.ToString.Trim) = residuo.Giorni
                    rowOrari("Ore_" & colIndex.ToString.Trim) = residuo.Ore
                    rowOrari("Minuti_" & colIndex.ToString.Trim) = residuo.Minuti
                    Exit For
                End If
            Next

            ' The hidden code column is what btnOK_Click later uses to match a group of columns
            ' back to its time type.
            Dim gridOrari_colOrarioCodice As New MyDataGridNumericColumn
            With gridOrari_colOrarioCodice
                .DataField = "OrarioCodice_" & colIndex.ToString.Trim
                .Visibile = False
                .Split = colIndex + 1
                gridOrari_colOrarioCodice_collection.Add(gridOrari_colOrarioCodice)
            End With

            ' A type with HasGiorniDefinition shows only a days column, twice the normal width and
            ' accepting decimals; types without it show hours and minutes instead, with minutes
            ' capped at 59. Hidden columns still go into the collections so every group keeps four
            ' columns.
            Dim gridOrari_colGiorni As New MyDataGridNumericColumn
            With gridOrari_colGiorni
                If singleOrario.HasGiorniDefinition Then
                    .IndiceDescrizione = 724
                    .DataField = "Giorni_" & colIndex.ToString.Trim
                    .Definisci_Limiti(365, 0, 2)
                    .Width = larghezzaCampo * 2 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
                    .Split = colIndex + 1
                Else
                    .Visibile = False
                End If
                gridOrari_colGiorni_collection.Add(gridOrari_colGiorni)
            End With
            Dim gridOrari_colOre As New MyDataGridNumericColumn
            With gridOrari_colOre
                If singleOrario.HasGiorniDefinition = False Then
                    .IndiceDescrizione = 701
                    .DataField = "Ore_" & colIndex.ToString.Trim
                    .Definisci_Limiti(99999, 0, 0)
                    .Width = larghezzaCampo * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
                    .Split = colIndex + 1
                Else
                    .Visibile = False
                End If
                gridOrari_colOre_collection.Add(gridOrari_colOre)
            End With
            Dim gridOrari_colMinuti As New MyDataGridNumericColumn
            With gridOrari_colMinuti
                If singleOrario.HasGiorniDefinition = False Then
                    .IndiceDescrizione = 702
                    .DataField = "Minuti_" & colIndex.ToString.Trim
                    .Definisci_Limiti(59, 0, 0)
                    .Width = larghezzaCampo * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
                    .Split = colIndex + 1
                Else
                    .Visibile = False
                End If
                gridOrari_colMinuti_collection.Add(gridOrari_colMinuti)
            End With

            ' The index is advanced before the split is inserted, so the type at position k is
            ' shown in split k+1, the same number given to its columns' Split.
            colIndex = colIndex + 1

            If colIndex > 0 Then
                Me.gridOrari.InsertHorizontalSplit(colIndex)
            End If

            ' Each split's caption is the time type's description, centred above its columns.
            Me.gridOrari.Splits.Item(colIndex).CaptionStyle.HorizontalAlignment = C1.Win.C1TrueDBGrid.AlignHorzEnum.Center
            Me.gridOrari.Splits.Item(colIndex).Caption = singleOrario.Descrizione

        Next


        ' The ID column and any columns without a Split value are added without a split of their
        ' own.
        With Me.gridOrari_colID
            .DataField = "ID"
            .Visibile = False
        End With
        With Me.gridOrari
            .AllowAddNew = False
            .AllowColMove = False
            .AllowColSelect = False
            .MaxRow = 2
            .PosizioneRiga = Me.panelAvanzate.PosizioneRiga + 1
            .PosizioneColonna = Me.lblDataDa.PosizioneColonna
            .Columns.Add(Me.gridOrari_colID)
            For Each gridOrari_colOrarioCodice As MyDataGridNumericColumn In gridOrari_colOrarioCodice_collection
                .Columns.Add(gridOrari_colOrarioCodice)
            Next

            ' Columns are added kind by kind (all codes, then all days, hours and minutes), so
            ' each split gathers its own columns by Split number. Horizontal scrolling is switched
            ' off in every split that holds a time type.
            For Each gridOrari_colGiorni As MyDataGridNumericColumn In gridOrari_colGiorni_collection
                .Columns.Add(gridOrari_colGiorni)
                .Splits(gridOrari_colGiorni.Split).HScrollBar.Style = C1.Win.C1TrueDBGrid.ScrollBarStyleEnum.None 'Disabilito scroll orizzontale
            Next

            For Each gridOrari_colOre As MyDataGridNumericColumn In gridOrari_colOre_collection
                .Columns.Add(gridOrari_colOre)
                .Splits(gridOrari_colOre.Split).HScrollBar.Style = C1.Win.C1TrueDBGrid.ScrollBarStyleEnum.None 'Disabilito scroll orizzontale
            Next

            For Each gridOrari_colMinuti As MyDataGridNumericColumn In gridOrari_colMinuti_collection
                .Columns.Add(gridOrari_colMinuti)
                .Splits(gridOrari_colMinuti.Split).HScrollBar.Style = C1.Win.C1TrueDBGrid.ScrollBarStyleEnum.None 'Disabilito scroll orizzontale
            Next

        End With
        Me.Controls.Add(Me.gridOrari)

        ' Binding happens after all columns and splits exist, so each grid column attaches to the
        ' DataTable column named in its DataField.
        Me.gridOrari.SetDataBinding(Me.dtOrari, String.Empty, True)
    End Sub

    ''' <summary>
    ''' Repetition count and unit are shown only for repeated entry (ID 1) and hidden for
    ''' single-period entry (ID 0).
    ''' </summary>
    Private Sub cmbTipoInserimento_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTipoInserimento.SelectedValueChanged
        If Not Me.cmbTipoInserimento.SelectedValue Is Nothing Then
            If DirectCast(Me.cmbTipoInserimento.SelectedValue, Integer) = 0 Then
                Me.txtRipetizioniNumero.Visible = False
                Me.cmbRipetizioniTempo.Visible = False
            Else
                Me.txtRipetizioniNumero.Visible = True
                Me.cmbRipetizioniTempo.Visible = True
            End If
        End If
    End Sub

    Private Sub tlbStandard_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tlbStandard.ButtonClick
        Select Case e.Button.Tag.ToString
            Case "HELP"
                If Me.ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    Me.ConfigurazioniSoftware.Help_Avvia("Anagrafica Dipendenti")
                Else
                    Me.ConfigurazioniSoftware.Help_Avvia("Employees File")
                End If

        End Select
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click

        ' In repeated mode the OK button does nothing until a repetition count is entered, which
        ' keeps the CInt calls below from receiving an empty text.
        If DirectCast(Me.cmbTipoInserimento.SelectedValue, Integer) = 0 OrElse Me.txtRipetizioniNumero.TextLength <> 0 Then
            ' Commits the cell being edited to the DataTable before the values are read.
            Me.gridOrari.UpdateData()
            Me.dtOrari.AcceptChanges()

            Dim rowOrari As DataRow = Me.dtOrari.Rows(0)

            ' Maps each period's start date to its end date; starts only increase in repeated
            ' mode, so no key repeats.
            Dim datePeriods As New Dictionary(Of Date, Date)
            Dim addDate As Date
            If DirectCast(Me.cmbTipoInserimento.SelectedValue, Integer) = 0 Then
                ' Single-period mode produces one period, from the start date to the end date as
                ' entered, unless the end date comes before the start date.
                If Me.txtDataA.Value.Date >= Me.txtDataDa.Value.Date Then datePeriods.Add(Me.txtDataDa.Value.Date, Me.txtDataA.Value.Date)
            Else
                Dim dateDa As Date = Me.txtDataDa.Value.Date
                Dim dateA As Date = Me.txtDataA.Value.Date
                Dim giornoInizio As Integer
                addDate = dateDa
                ' Each pass turns the current start into a period ending the day before the next
                ' start. From 1 January to 31 December every 1 month, the periods are 1–31
                ' January, 1–29 February in a leap year, through 1–31 December; the loop then
                ' stops because the next start, 1 January, is past the end date.
                While addDate <= dateA
                    If addDate >= dateDa Then
                        giornoInizio = addDate.Day
                        If addDate.Month = dateDa.Month AndAlso addDate.Day > Date.DaysInMonth(dateDa.Year, dateDa.Month) Then
                            giornoInizio = Date.DaysInMonth(dateDa.Year, dateDa.Month)
                        ElseIf addDate.Month = dateA.Month AndAlso addDate.Day > Date.DaysInMonth(dateA.Year, dateA.Month) Then
                            giornoInizio = Date.DaysInMonth(dateA.Year, dateA.Month)
                        End If
                    End If
                    ' The period start is built from addDate's year and month with giornoInizio as
                    ' the day.
                    Dim dateDaInserimento As Date = New Date(addDate.Year, addDate.Month, giornoInizio, New System.Globalization.GregorianCalendar())

                    ' DateAdd keeps month ends valid: from 31 January plus one month gives 29
                    ' February in 2024, so that period runs 31 January–28 February and the next
                    ' one starts on 29 February.
                    Select Case DirectCast(Me.cmbRipetizioniTempo.SelectedValue, Integer)
                        Case 0
                            addDate = DateAdd(DateInterval.Day, CInt(Me.txtRipetizioniNumero.Text), addDate)
                        Case 1
                            addDate = DateAdd(DateInterval.Month, CInt(Me.txtRipetizioniNumero.Text), addDate)
                        Case 2
                            addDate = DateAdd(DateInterval.Year, CInt(Me.txtRipetizioniNumero.Text), addDate)
                    End Select

                    Dim dateAInserimento As Date = DateAdd(DateInterval.Day, -1, addDate)

                    ' A period that would end after the end date is dropped, not shortened. From 1
                    ' January to 30 November every 3 months, the periods are January–March,
                    ' April–June and July–September; October–December ends on 31 December, past 30
                    ' November, and is left out.
                    If dateAInserimento > dateA Then
                        Exit While
                    End If
                    datePeriods.Add(dateDaInserimento, dateAInserimento)


                End While
            End If

            ' With no period, OK does nothing and the incoming balances stay. Otherwise they are
            ' cleared here; the results are built into RowResiduiList instead.
            If datePeriods.Count = 0 Then Exit Sub
            Me.RowResidui.Clear()

            ' Numbers the periods from 1 to form the RowResiduiList keys.
            Dim increment As Integer = 0
            For Each key As Date In datePeriods.Keys
                Dim listRowResidui As New List(Of OrarioResiduoClass)
                ' Every period gets one balance per configured time type, and the same grid values
                ' are copied into each period.
                For Each singleOrarioConfig As OrarioConfigurazioneClass In Me.OrariConfiguratiInArchivio
                    Dim singleRowResiduo As New OrarioResiduoClass
                    With singleRowResiduo
                        .DataDa = key
                        .DataA = datePeriods.Item(key)
                        .OrarioCodice = singleOrarioConfig.Codice
                        ' Scans the generated columns for the code column whose value equals this
                        ' type's code, then reads the days, hours and minutes with the same
                        ' suffix.
                        For Each column As DataColumn In Me.dtOrari.Columns
                            If column.ColumnName.StartsWith("OrarioCodice") AndAlso CDbl(rowOrari(column.ColumnName)) = singleOrarioConfig.Codice Then
                                ' The suffix after the underscore picks the sibling columns, so
                                ' "OrarioCodice_2" leads to Giorni_2, Ore_2 and Minuti_2.
                                Dim index As String = column.ColumnName.Split("_")(1)
                                'Gestione Giorni
                                If Not rowOrari("Giorni_" & index) Is DBNull.Value AndAlso CDbl(rowOrari("Giorni_" & index)) > 0 Then
                                    ' Empty (DBNull) or non-positive values are stored as 0, so
                                    ' each balance has either days or hours and minutes set, never
                                    ' a negative value.
                                    .Giorni = rowOrari("Giorni_" & index)
                                Else
                                    .Giorni = 0
                                End If
                                'Gestione ORE
                                If Not rowOrari("Ore_" & index) Is DBNull.Value AndAlso CDbl(rowOrari("Ore_" & index)) > 0 Then
                                    .Ore = rowOrari("Ore_" & index)
                                Else
                                    .Ore = 0
                                End If
                                'Gestione MINUTI
                                If Not rowOrari("Minuti_" & index) Is DBNull.Value AndAlso CDbl(rowOrari("Minuti_" & index)) > 0 Then
                                    .Minuti = rowOrari("Minuti_" & index)
                                Else
                                    .Minuti = 0
                                End If
                                Exit For
                            End If
                        Next
                    End With

                    listRowResidui.Add(singleRowResiduo)
                Next
                increment = increment + 1

                ' Each period's list goes under its number, from 1 upwards.
                Me.RowResiduiList.Add(increment, listRowResidui)
            Next
            ' Marks the entry as saved before the dialog closes.
            Me.HasSaved = True
            Me.Cursor = Cursors.Default
            Me.Close()
        End If

    End Sub


End Class
