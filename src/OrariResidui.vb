Option Explicit On
Imports Configurazioni
Imports FunzioniComuni
Imports System.Windows.Forms

''' <summary>
''' Dialog that edits leftover balances grouped by date period. Form_Load reads
''' ConfigurazioniSoftware, OrariConfiguratiInArchivio and OrariResiduiList, so the caller must
''' assign all three before showing it. Afterwards the caller reads OrariResiduiList back when
''' HasSaved is True.
''' </summary>
Public Class OrariResidui

    ''' <summary>
    ''' Shared settings object. Every caption, size factor, image and help call in the form goes
    ''' through it.
    ''' </summary>
    Private _ConfigurazioniSoftware As ConfigurazioniSoftware
    Property ConfigurazioniSoftware() As ConfigurazioniSoftware
        Set(value As ConfigurazioniSoftware)
            _ConfigurazioniSoftware = value
        End Set
        Get
            Return _ConfigurazioniSoftware
        End Get
    End Property

    ''' <summary>
    ''' File helper, used only to check that the background image exists before it is loaded.
    ''' </summary>
    Private ReadOnly FunzioniFiles As FunzioniComuni.GestioneFiles = New FunzioniComuni.GestioneFiles

    Private WithEvents btnOK As MyButton = New MyButton(1)
    Private WithEvents btnAnnulla As MyButton = New MyButton(1)
    Private WithEvents tlbStandard As New MyToolBar
    Private ReadOnly tlbBtnHelp As New MyToolBarButton
    Private WithEvents gridGestione As New MyDataGrid
    Private ReadOnly gridGestione_colID As New MyDataGridNumericColumn
    Private ReadOnly gridGestione_colDataDa As New MyDataGridTextColumn
    Private ReadOnly gridGestione_colDataA As New MyDataGridTextColumn
    Private ReadOnly gridGestione_colEdit As New MyDataGridTextColumn
    Private ReadOnly gridGestione_colDelete As New MyDataGridDeleteRowColumn
    Private dtGestione As New DataTable
    Private WithEvents btnResiduoNew As MyButton = New MyButton(1)

    ''' <summary>
    ''' Maps each configured schedule code to its zero-based position c. That position is the suffix
    ''' of the schedule's four DataTable columns and is one less than its grid split index.
    ''' DefinizioneGrid fills it once.
    ''' </summary>
    Private OrariConfiguratiList As Dictionary(Of Double, Integer) = New Dictionary(Of Double, Integer)
    ''' <summary>
    ''' Last key handed out for a grid row. It only grows, so keys freed by delete or edit are never
    ''' reused, and every stored key is at least 1.
    ''' </summary>
    Private GridRowID As Integer = 0
    ''' <summary>
    ''' Working copy of the balances, with one entry per grid row keyed by row ID. Each entry holds
    ''' the balances of one date period across schedules. btnOK_Click rebuilds OrariResiduiList from
    ''' it.
    ''' </summary>
    Private OrariResidui_Grid As Dictionary(Of Double, List(Of OrarioResiduoClass)) = New Dictionary(Of Double, List(Of OrarioResiduoClass))
    ''' <summary>
    ''' Start date proposed for a new period. It begins as 1 January of the current year, and
    ''' AggiornaGrid moves it to the day after the latest-starting period's DataA.
    ''' </summary>
    Private LastDate As Date = New Date(Now.Date.Year, 1, 1, New Globalization.GregorianCalendar())

    Private _OrariConfiguratiInArchivio As List(Of OrarioConfigurazioneClass)
    Property OrariConfiguratiInArchivio() As List(Of OrarioConfigurazioneClass)
        Set(value As List(Of OrarioConfigurazioneClass))
            _OrariConfiguratiInArchivio = value
        End Set
        Get
            Return _OrariConfiguratiInArchivio
        End Get
    End Property

    ''' <summary>
    ''' Balances supplied by the caller. On OK the same list object is cleared and refilled, so a
    ''' caller holding this reference sees the new contents.
    ''' </summary>
    Private _OrariResiduiList As List(Of OrarioResiduoClass) = New List(Of OrarioResiduoClass)
    Property OrariResiduiList() As List(Of OrarioResiduoClass)
        Set(value As List(Of OrarioResiduoClass))
            _OrariResiduiList = value
        End Set
        Get
            Return _OrariResiduiList
        End Get
    End Property

    ''' <summary>
    ''' Set by every add, edit and delete, and cleared only by OK. While it is set, closing the form
    ''' asks for confirmation.
    ''' </summary>
    Private bModifica As Boolean

    ''' <summary>
    ''' True only after OK, so the caller can tell a confirmed result from cancel or closing the
    ''' window.
    ''' </summary>
    Private _HasSaved As Boolean = False
    Property HasSaved() As Boolean
        Set(value As Boolean)
            _HasSaved = value
        End Set
        Get
            Return _HasSaved
        End Get
    End Property

#Region " FORM "
    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Me.Visible = False 'NASCONDO TUTTO PER EVITARE IL RIDISEGNO

        'DEFINISCONO LAMBIENTE STANDARD PER IL FORM
        Me.ConfigurazioniSoftware.DefinizioneObjStd(Me, "")
        ' Title made of localized text entries followed by the application version.
        Me.Text = Me.ConfigurazioniSoftware.DescrizioniInLingua(765) & " (" & Me.ConfigurazioniSoftware.DescrizioniInLingua(1) & " " & Me.ConfigurazioniSoftware.Constants.Application.Versione & ")"

        '' TOOLBAR & BUTTONS/MENUITEMS
        With Me.tlbStandard
            .Buttons.Add(Me.tlbBtnHelp)
            .ImageList = Me.ConfigurazioniSoftware.imlStandard
            With Me.tlbBtnHelp
                .ImageKey = "HELP"
                .IndiceDescrizione = 3
                .Tag = "HELP"

            End With


        End With
        Me.Controls.Add(Me.tlbStandard)

        ' Consecutive balances with the same DataDa and DataA become one grid row. Only adjacent
        ' balances are grouped, so periods A, A, B give row 1 = [A, A] and row 2 = [B], while A,
        ' B, A give three rows. DataDa and DataA start at the default Date, so any normally dated
        ' first balance opens a group.
        Dim DataDa As Date
        Dim DataA As Date
        Dim Dlist As List(Of OrarioResiduoClass)
        For Each Residuo As OrarioResiduoClass In Me.OrariResiduiList
            If Residuo.DataDa <> DataDa OrElse Residuo.DataA <> DataA Then
                DataDa = Residuo.DataDa
                DataA = Residuo.DataA
                ' The previous group is stored only when one exists, because GridRowID is still 0
                ' until the first group opens.
                If Me.GridRowID > 0 Then
                    Me.OrariResidui_Grid.Add(Me.GridRowID, Dlist)
                End If
                Dlist = New List(Of OrarioResiduoClass)
                Me.GridRowID += 1
            End If
            Dlist.Add(Residuo)
        Next
        ' Stores the final group, which no period change follows. With an empty list nothing is
        ' added and GridRowID stays 0.
        If Me.GridRowID > 0 Then
            Me.OrariResidui_Grid.Add(Me.GridRowID, Dlist)
        End If

        ' DefinizioneGrid must run first, because it creates the DataTable columns and fills
        ' OrariConfiguratiList, and AggiornaGrid writes into both.
        DefinizioneGrid()
        AggiornaGrid()

        With Me.btnResiduoNew
            .IndiceDescrizione = 768
            ' Places the new-period button on the layout row just below the grid.
            .PosizioneRiga = Me.gridGestione.PosizioneRiga + 1
            .PosizioneColonna = 1
            .AutoSizeMode = AutoSizeMode.GrowAndShrink
            .AutoSize = True
        End With
        Me.Controls.Add(Me.btnResiduoNew)

        With Me.btnOK
            .IndiceDescrizione = 17
        End With
        Me.Controls.Add(Me.btnOK)

        With Me.btnAnnulla
            .IndiceDescrizione = 9
        End With
        Me.Controls.Add(Me.btnAnnulla)


        ' Runs after all controls are added, because it sizes the form from the grid and button
        ' positions.
        ConfiguraOggetti() 'RIDEFINISCI TUTTO QUELLO CHE NON è CONGEGNALATO ALLE 2 PROCEDURE
        Me.Visible = True 'RIMOSTRO IL FORM

    End Sub
    Private Sub Form_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' Enter is turned into Tab so that it moves to the next control.
        If e.KeyChar = Chr(Windows.Forms.Keys.Enter) Then SendKeys.Send(vbTab)
    End Sub
    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' The help key opens the same topic as the toolbar button, chosen by the user's language.
        If e.KeyCode = Me.ConfigurazioniSoftware.Constants.Key.Help Then
            If Me.ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                Me.ConfigurazioniSoftware.Help_Avvia("Anagrafica Dipendenti")
            Else
                Me.ConfigurazioniSoftware.Help_Avvia("Employees File")
            End If
        End If
    End Sub
    Private Sub Form_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only unsaved changes trigger the prompt. No is the default button and cancels the close;
        ' Yes closes and discards the edits. btnOK_Click clears the flag before closing, so
        ' confirming never prompts.
        If Me.bModifica Then
            If MessageBox.Show(Me.ConfigurazioniSoftware.DescrizioniInLingua(107) & System.Environment.NewLine & Me.ConfigurazioniSoftware.DescrizioniInLingua(108),
                               Me.ConfigurazioniSoftware.DescrizioniInLingua(109),
                               MessageBoxButtons.YesNo,
                               MessageBoxIcon.Question,
                               MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                e.Cancel = True

            End If

        End If

    End Sub
    ''' <summary>
    ''' Final layout. It widens the grid, places OK and Annulla below the new-period button, sizes
    ''' the form around them with margins scaled by the screen factors, and applies the optional
    ''' background.
    ''' </summary>
    Private Sub ConfiguraOggetti()
        Me.ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)


        With Me.tlbBtnHelp
            .ToolTipText = .ToolTipText & " (" & Me.ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"
        End With

        With Me.gridGestione
            .Splits(0).SplitSizeMode = C1.Win.C1TrueDBGrid.SizeModeEnum.NumberOfColumns
            .Width = .Width + CInt(20 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        End With
        Me.btnAnnulla.Top = Me.btnResiduoNew.Top + Me.btnResiduoNew.Height + (10 * Me.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)
        ' Annulla lines up with the grid's right edge, and OK sits to its left with a 30-unit
        ' scaled gap.
        Me.btnAnnulla.Left = Me.gridGestione.Left + Me.gridGestione.Width - Me.btnOK.Width
        Me.btnOK.Top = Me.btnAnnulla.Top
        Me.btnOK.Left = Me.btnAnnulla.Left - Me.btnOK.Width - (30 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        Me.Width = Me.btnAnnulla.Left + Me.btnAnnulla.Width + (20 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        Me.Height = Me.btnAnnulla.Top + Me.btnAnnulla.Height + (45 * Me.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)

        ' The background is loaded only when a path is configured and the file exists.
        If Me.ConfigurazioniSoftware.CurrentOptions.FileSfondo.Length > 0 AndAlso Me.FunzioniFiles.File.TestaEsistenza(Me.ConfigurazioniSoftware.CurrentOptions.FileSfondo) Then
            Me.BackgroundImage = Image.FromFile(Me.ConfigurazioniSoftware.CurrentOptions.FileSfondo)
        End If
        ' Must follow the width calculation, since it pins the toolbar tooltip to the form's right
        ' edge.
        Me.tlbStandard.ToolTip.Left = Me.Width - Me.tlbStandard.ToolTip.Width
        Me.tlbStandard.ToolTip.Height = Me.tlbStandard.Height

        Me.CenterToScreen()
    End Sub
#End Region

    ''' <summary>
    ''' Builds the DataTable schema and the grid layout. Split 0 holds the ID and dates, each
    ''' configured schedule gets its own split captioned with its description, and a last split
    ''' holds the edit and delete buttons. It must run once per form, because repeated column names
    ''' or dictionary keys would throw.
    ''' </summary>
    Private Sub DefinizioneGrid()
        With Me.dtGestione
            With .Columns
                .Add("ID", GetType(Integer))
                .Add("DataDa", GetType(Date))
                .Add("DataA", GetType(Date))

            End With
        End With

        ' Column width shrinks as schedules are added: up to 5 gives 60, 6 to 8 gives 40, 9 or 10
        ' gives 35, and more than 10 gives 20. Day columns use twice the width, so with 7
        ' schedules they are 80 and hour or minute columns are 40, before the screen factor.
        Dim iLarghezzaColonneOrari As Integer = 60
        If Me.OrariConfiguratiInArchivio.Count > 10 Then
            iLarghezzaColonneOrari = 20
        ElseIf Me.OrariConfiguratiInArchivio.Count > 8 Then
            iLarghezzaColonneOrari = 35
        ElseIf Me.OrariConfiguratiInArchivio.Count > 5 Then
            iLarghezzaColonneOrari = 40
        End If

        ' c is the zero-based schedule position, and that schedule's columns go to split c + 1
        ' because split 0 holds the ID and dates.
        Dim c As Integer = 0
        With Me.gridGestione
            .Splits(0).CaptionStyle.HorizontalAlignment = C1.Win.C1TrueDBGrid.AlignHorzEnum.Center
            .Splits(0).Caption = " "

        End With
        Dim OrarioCodiceColList As New List(Of MyDataGridNumericColumn)
        Dim GiorniColList As New List(Of MyDataGridNumericColumn)
        Dim OreColList As New List(Of MyDataGridNumericColumn)
        Dim MinutiColList As New List(Of MyDataGridNumericColumn)

        For Each Orario As OrarioConfigurazioneClass In Me.OrariConfiguratiInArchivio
            ' Schedule codes must be unique in OrariConfiguratiInArchivio, since Dictionary.Add
            ' throws on a repeated key.
            Me.OrariConfiguratiList.Add(Orario.Codice, c)
            With Me.dtGestione
                With .Columns
                    ' Four columns per schedule, named by position. For example, the third
                    ' schedule gets OrarioCodice_2, Giorni_2, Ore_2 and Minuti_2.
                    .Add("OrarioCodice_" & c.ToString.Trim, GetType(Integer))
                    .Add("Giorni_" & c.ToString.Trim, GetType(Double))
                    .Add("Ore_" & c.ToString.Trim, GetType(Integer))
                    .Add("Minuti_" & c.ToString.Trim, GetType(Integer))
                End With
            End With
            ' Hidden column that carries the schedule code for the row.
            Dim obColOrario As New MyDataGridNumericColumn
            With obColOrario
                .DataField = "OrarioCodice_" & c.ToString.Trim
                .Visibile = False
            End With
            OrarioCodiceColList.Add(obColOrario)
            Dim obColGiorno As New MyDataGridNumericColumn
            With obColGiorno
                ' A schedule with a day definition shows only its days column, at double width.
                ' Any other schedule shows only hours and minutes. Every column is locked, so
                ' values change only through the edit dialog.
                If Orario.HasGiorniDefinition Then
                    .IndiceDescrizione = 724
                    .DataField = "Giorni_" & c.ToString.Trim
                    .Width = iLarghezzaColonneOrari * 2 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
                    .Split = c + 1
                    .Locked = True
                Else
                    .Visibile = False
                End If
            End With
            GiorniColList.Add(obColGiorno)
            Dim obColOre As New MyDataGridNumericColumn
            With obColOre
                If Orario.HasGiorniDefinition = False Then
                    .IndiceDescrizione = 701
                    .DataField = "Ore_" & c.ToString.Trim
                    .Width = iLarghezzaColonneOrari * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
                    .Split = c + 1
                    .Locked = True
                Else
                    .Visibile = False
                End If
            End With
            OreColList.Add(obColOre)
            Dim obColMinuti As New MyDataGridNumericColumn
            With obColMinuti
                If Orario.HasGiorniDefinition = False Then
                    .IndiceDescrizione = 702
                    .DataField = "Minuti_" & c.ToString.Trim
                    .Width = iLarghezzaColonneOrari * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
                    .Split = c + 1
                    .Locked = True
                Else
                    .Visibile = False
                End If
            End With
            MinutiColList.Add(obColMinuti)

            ' c is incremented before the split is inserted, so the new split's index equals the c
            ' + 1 used above. The first schedule, with c = 0, fills split 1, and then split 1 is
            ' inserted and captioned.
            c += 1
            Me.gridGestione.InsertHorizontalSplit(c)
            Me.gridGestione.Splits(c).CaptionStyle.HorizontalAlignment = C1.Win.C1TrueDBGrid.AlignHorzEnum.Center
            Me.gridGestione.Splits(c).Caption = Orario.Descrizione
        Next

        With Me.gridGestione_colID
            .DataField = "ID"
            .Visibile = False
        End With
        With Me.gridGestione_colDataDa
            .IndiceDescrizione = 766
            .DataField = "DataDa"
            .Allineamento = MyDataGridTextColumn.valAllineamento.Centro
            .Width = 60 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            .NumberFormat = "Short Date"
            .Locked = True
        End With
        With Me.gridGestione_colDataA
            .IndiceDescrizione = 767
            .DataField = "DataA"
            .Width = 60 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            .NumberFormat = "Short Date"
            .Locked = True
        End With
        With Me.gridGestione_colEdit
            .Allineamento = MyDataGridTextColumn.valAllineamento.Centro
            .ButtonStyle = True
            .Locked = True
            .Width = 30 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            ' The split index is read before the last split is inserted, so the edit and delete
            ' columns name the split created just below and captioned "-".
            .Split = Me.gridGestione.Splits.ColCount
        End With
        With Me.gridGestione_colDelete
            .Allineamento = MyDataGridTextColumn.valAllineamento.Centro
            .ButtonStyle = True
            .Locked = True
            .Width = 30 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            .Split = Me.gridGestione.Splits.ColCount
        End With
        Me.gridGestione.InsertHorizontalSplit(Me.gridGestione.Splits.ColCount)
        Me.gridGestione.Splits(Me.gridGestione.Splits.ColCount - 1).Caption = "-"

        With Me.gridGestione
            ' Rows cannot be added in the grid itself; new periods come only from btnResiduoNew.
            .AllowAddNew = False
            .AllowColMove = False
            .AllowColSelect = False
            .MaxRow = 15
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            ' Columns are added grouped by kind rather than by schedule: all code columns, then
            ' days, hours and minutes. Each visible one carries the split set above, and that
            ' split's horizontal scroll bar is hidden.
            .Columns.Add(Me.gridGestione_colID)
            .Columns.Add(Me.gridGestione_colDataDa)
            .Columns.Add(Me.gridGestione_colDataA)
            For Each colOrarioCodice As MyDataGridNumericColumn In OrarioCodiceColList
                .Columns.Add(colOrarioCodice)
            Next
            For Each colGiorni As MyDataGridNumericColumn In GiorniColList
                .Columns.Add(colGiorni)
                .Splits(colGiorni.Split).HScrollBar.Style = C1.Win.C1TrueDBGrid.ScrollBarStyleEnum.None
            Next
            For Each colOre As MyDataGridNumericColumn In OreColList
                .Columns.Add(colOre)
                .Splits(colOre.Split).HScrollBar.Style = C1.Win.C1TrueDBGrid.ScrollBarStyleEnum.None
            Next
            For Each colMinuti As MyDataGridNumericColumn In MinutiColList
                .Columns.Add(colMinuti)
                .Splits(colMinuti.Split).HScrollBar.Style = C1.Win.C1TrueDBGrid.ScrollBarStyleEnum.None
            Next
            .Columns.Add(Me.gridGestione_colEdit)
            .Columns.Add(Me.gridGestione_colDelete)
            ' The edit and delete buttons are always drawn, with icons from the shared image list.
            .Splits(Me.gridGestione_colEdit.Split).DisplayColumns(Me.gridGestione_colEdit).ButtonAlways = True
            .Splits(Me.gridGestione_colEdit.Split).DisplayColumns(Me.gridGestione_colEdit).Style.ForegroundImage = Me.ConfigurazioniSoftware.imlStandard.Images("APRI")
            .Splits(Me.gridGestione_colDelete.Split).DisplayColumns(Me.gridGestione_colDelete).ButtonAlways = True
            .Splits(Me.gridGestione_colDelete.Split).DisplayColumns(Me.gridGestione_colDelete).Style.ForegroundImage = Me.ConfigurazioniSoftware.imlStandard.Images("ELIMINA")
        End With

        Me.Controls.Add(Me.gridGestione)

    End Sub

    ''' <summary>
    ''' Rebuilds the whole table from OrariResidui_Grid, one row per key, and writes each balance
    ''' into its schedule's columns. It then sorts by dates, moves LastDate and rebinds the grid. It
    ''' runs after every change.
    ''' </summary>
    Private Sub AggiornaGrid()
        Dim c As Integer

        Dim dr As DataRow
        Dim dv As DataView

        Me.dtGestione.Rows.Clear()

        For Each RigaID As Double In Me.OrariResidui_Grid.Keys
            dr = Me.dtGestione.Rows.Add
            dr.Item("ID") = RigaID
            dr.Item("DataDa") = Me.OrariResidui_Grid(RigaID).Item(0).DataDa
            dr.Item("DataA") = Me.OrariResidui_Grid(RigaID).Item(0).DataA
            For Each Riga As OrarioResiduoClass In Me.OrariResidui_Grid(RigaID)
                ' Linear lookup of the balance's schedule position among the configured codes; a
                ' balance of a schedule no longer configured has no columns and is not shown.
                c = -1
                For Each Codice As Double In Me.OrariConfiguratiList.Keys
                    If Riga.OrarioCodice = Codice Then
                        c = Me.OrariConfiguratiList(Codice)
                        Exit For
                    End If
                Next
                If c < 0 Then Continue For
                ' Schedules without a balance in this period leave their columns as DBNull.
                dr.Item("OrarioCodice_" & c.ToString.Trim) = Riga.OrarioCodice
                dr.Item("Giorni_" & c.ToString.Trim) = Riga.Giorni
                dr.Item("Ore_" & c.ToString.Trim) = Riga.Ore
                dr.Item("Minuti_" & c.ToString.Trim) = Riga.Minuti
            Next
        Next

        ' The view is sorted by DataDa, then DataA, so its last row is the latest-starting period,
        ' and LastDate becomes the day after its DataA. A period ending 31 December moves LastDate
        ' to 1 January of the next year. With no rows, LastDate keeps its previous value.
        dv = New DataView(Me.dtGestione, String.Empty, "DataDa, DataA", DataViewRowState.CurrentRows)
        If dv.Count > 0 Then
            Me.LastDate = DateAdd(DateInterval.Day, 1, dv.Item(dv.Count - 1).Item("DataA"))
        End If
        ' The grid shows the sorted view, while the hidden ID ties each row back to its
        ' OrariResidui_Grid key.
        Me.gridGestione.SetDataBinding(dv, String.Empty, True)
    End Sub

    Private Sub gridGestione_ButtonClick(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles gridGestione.ButtonClick
        If e.Column.DataColumn Is Me.gridGestione_colEdit Then
            Dim IDSelected As Integer
            ' Both buttons act on the ID held in the current row's hidden ID column.
            IDSelected = CType(Me.gridGestione_colID.Value, Integer)
            ResiduoOpen(IDSelected)
        ElseIf e.Column.DataColumn Is Me.gridGestione_colDelete Then
            Dim ID As Integer = CType(Me.gridGestione_colID.Value, Integer)
            ' The dictionary entry and the change flag are updated only when DeleteRow reports
            ' success.
            If Me.gridGestione.DeleteRow(True) Then
                Me.OrariResidui_Grid.Remove(ID)
                Me.bModifica = True
                AggiornaGrid()
            End If
        End If

    End Sub

    Private Sub btnAnnulla_Click(sender As Object, e As EventArgs) Handles btnAnnulla.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Rebuilds the caller's list from every grid row. A balance is kept when any of days, hours or
    ''' minutes is positive, so 0 days, 0 hours and 15 minutes is kept, while all zeros are dropped.
    ''' Order follows the dictionary, not the date sort.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Me.OrariResiduiList.Clear()
        For Each RigaID As Double In Me.OrariResidui_Grid.Keys
            For Each Residuo As OrarioResiduoClass In Me.OrariResidui_Grid.Item(RigaID)
                If Residuo.Giorni > 0 OrElse Residuo.Ore > 0 OrElse Residuo.Minuti > 0 Then
                    Me.OrariResiduiList.Add(Residuo)
                End If
            Next
        Next
        ' Clearing the flag before Close keeps FormClosing from asking for confirmation.
        Me.bModifica = False
        Me.HasSaved = True
        Me.Close()

    End Sub
    Private Sub tlbStandard_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tlbStandard.ButtonClick
        Dim TagToolBar As String = e.Button.Tag.ToString

        Select Case TagToolBar
            Case "HELP"
                If Me.ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    Me.ConfigurazioniSoftware.Help_Avvia("Anagrafica Dipendenti")
                Else
                    Me.ConfigurazioniSoftware.Help_Avvia("Employees File")
                End If
        End Select

    End Sub

    Private Sub btnResiduoNew_Click(sender As Object, e As EventArgs) Handles btnResiduoNew.Click
        ' ID 0 never matches a stored key, which always starts at 1, so it asks ResiduoOpen for a
        ' new period.
        ResiduoOpen(0)
    End Sub

    ''' <summary>
    ''' Opens the period editor. For ID 0 it proposes a single balance running from LastDate to 31
    ''' December of that year, so a LastDate of 1 July gives 1 July to 31 December. Otherwise it
    ''' passes the row's own list object.
    ''' </summary>
    Private Sub ResiduoOpen(ID As Integer)
        Dim oForm As OrarioResiduoGestione = New OrarioResiduoGestione
        oForm.ConfigurazioniSoftware = Me.ConfigurazioniSoftware
        oForm.OrariConfiguratiInArchivio = Me.OrariConfiguratiInArchivio
        oForm.RowResidui = New List(Of OrarioResiduoClass)
        If ID = 0 Then
            Dim residuo As OrarioResiduoClass = New OrarioResiduoClass
            residuo.DataDa = Me.LastDate
            residuo.DataA = New Date(Me.LastDate.Year, 12, Date.DaysInMonth(Me.LastDate.Year, 12), New Globalization.GregorianCalendar())
            oForm.RowResidui.Add(residuo)
        Else
            oForm.RowResidui = Me.OrariResidui_Grid.Item(ID)
        End If
        oForm.ShowDialog()
        ' On save the old row is removed, which does nothing for ID 0. Each period returned in
        ' RowResiduiList then becomes a row with a fresh ID, so one edit can produce several rows.
        If oForm.HasSaved Then
            Me.OrariResidui_Grid.Remove(ID)
            For Each Residuo As List(Of OrarioResiduoClass) In oForm.RowResiduiList.Values
                Me.GridRowID += 1
                ID = Me.GridRowID
                Me.OrariResidui_Grid.Add(ID, Residuo)
            Next
            Me.bModifica = True
            AggiornaGrid()

        End If
        ' Disposed only after its results have been read.
        oForm.Dispose()
        oForm = Nothing

    End Sub

End Class
