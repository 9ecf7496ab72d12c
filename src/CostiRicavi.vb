Imports C1.Win.C1TrueDBGrid

''' <summary>
''' Shows one employee's hourly cost and revenue rates in a grid and lets the user add, edit or
''' logically delete entries in a copy of the caller's dtCostiRicavi. On load the grid gets one split
''' per configured work schedule, each holding that schedule's cost and revenue columns, plus a
''' leading split for start date and job order and a trailing split for the edit and delete buttons.
''' The edit and add buttons pass one row to the CostoRicavoGestione dialog as a list of
''' CostoRicavoClass items, then write the returned list back into that row. bModifica records
''' unconfirmed changes so closing can ask before discarding them, while HasSaved tells the caller
''' whether the user confirmed with OK. ConfigurazioniSoftware, OrariConfiguratiInArchivio and
''' dtCostiRicavi must be set before the form is shown, because Load reads all three.
''' </summary>
Public Class CostiRicavi
	Inherits Configurazioni.MyForm

	Public Property ConfigurazioniSoftware() As Configurazioni.ConfigurazioniSoftware

	''' <summary>
	''' Used only to check that the background image file exists before it is loaded.
	''' </summary>
	Private ReadOnly FunzioniFiles As New FunzioniComuni.GestioneFiles

	Private WithEvents btnOK As New Configurazioni.MyButton(1)
	Private WithEvents btnAnnulla As New Configurazioni.MyButton(1)

	Private WithEvents tlbStandard As New Configurazioni.MyToolBar
	Private ReadOnly tlbBtnHelp As New Configurazioni.MyToolBarButton

	''' <summary>
	''' Looks up job order descriptions when a row is written back; it receives
	''' ConfigurazioniSoftware in Form_Load before any lookup can run.
	''' </summary>
	Private ReadOnly GestioneCommesse As New Configurazioni.Commesse

	Private WithEvents gridGestione As New Configurazioni.MyDataGrid
	Private ReadOnly gridGestione_colID As New Configurazioni.MyDataGridNumericColumn
	Private ReadOnly gridGestione_colDataDa As New Configurazioni.MyDataGridTextColumn
	Private ReadOnly gridGestione_colCommessaID As New Configurazioni.MyDataGridTextColumn
	Private ReadOnly gridGestione_colCommessa As New Configurazioni.MyDataGridTextColumn
	Private ReadOnly gridGestione_colEdit As New Configurazioni.MyDataGridTextColumn
	Private ReadOnly gridGestione_colDelete As New Configurazioni.MyDataGridDeleteRowColumn
	Private ReadOnly gridGestione_colElimina As New Configurazioni.MyDataGridCheckBoxColumn

	''' <summary>
	''' A copy of the caller's table, edited in place; the caller takes it back when HasSaved. It
	''' needs the columns ID, DataDa, CommessaID, Commessa and Elimina, plus a Costo_ and a Ricavo_
	''' column for each schedule code.
	''' </summary>
	Public Property dtCostiRicavi As New Data.DataTable

	Private WithEvents btnCostoRicavoNew As New Configurazioni.MyButton(1)

	''' <summary>
	''' Drives the grid layout: each schedule adds one split with a cost and a revenue column, and
	''' its count sets their width.
	''' </summary>
	Public Property OrariConfiguratiInArchivio() As List(Of Configurazioni.OrarioConfigurazioneClass)

	''' <summary>
	''' Set when a row is written back from the edit dialog and cleared by OK; while it is True,
	''' closing asks for confirmation.
	''' </summary>
	Private bModifica As Boolean

	''' <summary>
	''' Set only by OK, so the caller can tell a confirmed close from a cancelled one.
	''' </summary>
	Public Property HasSaved As Boolean = False

#Region " FORM "

	Private Sub Form_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
		' The form stays hidden while controls are added and laid out, and is shown again at the
		' end of Load.
		Me.Visible = False

		Me.ConfigurazioniSoftware.DefinizioneObjStd(Me)
		Me.Text = Me.ConfigurazioniSoftware.DescrizioniInLingua(845) _
				& Space(1) & "(" & Me.ConfigurazioniSoftware.DescrizioniInLingua(1) _
				& Space(1) & ConfigurazioniSoftware.Constants.Application.Versione & ")"
		Me.GestioneCommesse.ConfigurazioniSoftware = Me.ConfigurazioniSoftware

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

		' The grid must exist before the new-entry button, because that button is placed one row
		' below the grid's PosizioneRiga.
		Me.DefinizioneGrid()

		With Me.btnCostoRicavoNew
			.IndiceDescrizione = 768
			.PosizioneRiga = Me.gridGestione.PosizioneRiga + 1
			.PosizioneColonna = 1
			.AutoSizeMode = AutoSizeMode.GrowAndShrink
			.AutoSize = True
		End With
		Me.Controls.Add(Me.btnCostoRicavoNew)

		Me.btnOK.IndiceDescrizione = 17 'Conferma
		Me.Controls.Add(Me.btnOK)

		Me.btnAnnulla.IndiceDescrizione = 9 'Annulla
		Me.Controls.Add(Me.btnAnnulla)

		' Runs last because its layout reads the sizes of the grid and of the buttons added above.
		Me.ConfiguraOggetti()
		Me.Visible = True
	End Sub

	Private Sub Form_KeyPress(sender As System.Object, e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
		' Turns Enter into Tab, so Enter moves the focus to the next control.
		If e.KeyChar = Chr(Keys.Enter) Then
			SendKeys.Send(vbTab)
		End If
	End Sub

	Private Sub Form_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
		If e.KeyCode = Me.ConfigurazioniSoftware.Constants.Key.Help Then
			If Me.ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
				Me.ConfigurazioniSoftware.Help_Avvia("Anagrafica Dipendenti")
			Else
				Me.ConfigurazioniSoftware.Help_Avvia("Employees File")
			End If
		End If
	End Sub

	Private Sub Form_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
		If Me.bModifica Then
			' Asks only when changes are pending, with No as the default button; answering No
			' cancels the close and keeps the dialog open.
			If MessageBox.Show(
					Me.ConfigurazioniSoftware.DescrizioniInLingua(107) & Environment.NewLine _
					& Me.ConfigurazioniSoftware.DescrizioniInLingua(108),
					Me.ConfigurazioniSoftware.DescrizioniInLingua(109),
					MessageBoxButtons.YesNo, MessageBoxIcon.Question,
					MessageBoxDefaultButton.Button2) = vbNo Then

				e.Cancel = True
			End If
		End If
	End Sub

#End Region

#Region " CONFIGURAZIONE "

	Private Sub ConfiguraOggetti()
		Me.ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me)

		With Me.tlbBtnHelp
			.ToolTipText &= " (" & Me.ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"
		End With

		' Splits are sized by their number of columns, so each schedule split shows exactly its
		' cost and revenue pair.
		Me.gridGestione.Splits(0).SplitSizeMode = SizeModeEnum.NumberOfColumns
		With Me.gridGestione
			.Width += CInt(20 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
		End With

		' Buttons stack downward: Cancel sits below the new-entry button, and OK sits to its left
		' with a gap of 30 scaled pixels. Together they set the form's width and height.
		Me.btnAnnulla.Top = Me.btnCostoRicavoNew.Top + Me.btnCostoRicavoNew.Height + 10 * Me.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
		' Cancel is right-aligned to the grid's right edge, using OK's width as the button width.
		Me.btnAnnulla.Left = Me.gridGestione.Left + Me.gridGestione.Width - Me.btnOK.Width

		Me.btnOK.Top = Me.btnAnnulla.Top
		Me.btnOK.Left = Me.btnAnnulla.Left - Me.btnOK.Width - 30 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

		Me.Width = Me.btnAnnulla.Left + Me.btnAnnulla.Width + 20 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
		Me.Height = Me.btnAnnulla.Top + Me.btnAnnulla.Height + 45 * Me.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo

		'carico l'immagine di sfondo
		If Me.ConfigurazioniSoftware.CurrentOptions.FileSfondo.Length > 0 Then
			' The image is loaded only when a path is configured and the file exists, so a missing
			' file leaves the default background.
			If Me.FunzioniFiles.File.TestaEsistenza(Me.ConfigurazioniSoftware.CurrentOptions.FileSfondo) Then
				Me.BackgroundImage = System.Drawing.Bitmap.FromFile(Me.ConfigurazioniSoftware.CurrentOptions.FileSfondo)
			End If
		End If

		Me.tlbStandard.ToolTip.Left = Me.Width - Me.tlbStandard.ToolTip.Width
		Me.tlbStandard.ToolTip.Height = Me.tlbStandard.Height

		Me.CenterToScreen()
	End Sub

	Private Sub DefinizioneGrid()
		' Shrinks the schedule columns as the number of schedules grows: more than 10 gives 20, 9
		' or 10 gives 35, 6 to 8 gives 40, otherwise 60. For example, 7 schedules give 40 times
		' the screen width factor for each cost and revenue column.
		Dim iLarghezzaColonneOrari As Integer = 60
		If Me.OrariConfiguratiInArchivio.Count > 10 Then
			iLarghezzaColonneOrari = 20
		ElseIf Me.OrariConfiguratiInArchivio.Count > 8 Then
			iLarghezzaColonneOrari = 35
		ElseIf Me.OrariConfiguratiInArchivio.Count > 5 Then
			iLarghezzaColonneOrari = 40
		End If

		Dim siSplit As Integer = 0
		Me.gridGestione.Splits(0).CaptionStyle.HorizontalAlignment = AlignHorzEnum.Center
		Me.gridGestione.Splits(0).Caption = Space(1)

		Dim dgncCostiOrari As New List(Of Configurazioni.MyDataGridNumericColumn)
		Dim dgncRicaviOrari As New List(Of Configurazioni.MyDataGridNumericColumn)
		For Each OrarioConfigurato As Configurazioni.OrarioConfigurazioneClass In Me.OrariConfiguratiInArchivio
			Dim dgncCostoOrario As New Configurazioni.MyDataGridNumericColumn
			Dim dgncRicavoOrario As New Configurazioni.MyDataGridNumericColumn

			'Colonna del Costo per questo Orario
			With dgncCostoOrario
				.IndiceDescrizione = 846
				' Column names are built from the schedule code, so the table must hold a matching
				' Costo_ and Ricavo_ column for every configured schedule.
				.DataField = "Costo_" & OrarioConfigurato.Codice.ToString.Trim
				.Width = iLarghezzaColonneOrari * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
				' Split 0 holds ID, date and job order, so schedule n goes to split n. The split
				' itself is inserted a few lines below, after both columns point to it.
				.Split = siSplit + 1
				.Locked = True
			End With

			dgncCostiOrari.Add(dgncCostoOrario)

			'Colonna del Ricavo per questo Orario
			With dgncRicavoOrario
				.IndiceDescrizione = 847
				.DataField = "Ricavo_" & OrarioConfigurato.Codice.ToString.Trim
				.Width = iLarghezzaColonneOrari * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
				.Split = siSplit + 1
				.Locked = True
			End With

			dgncRicaviOrari.Add(dgncRicavoOrario)

			'Ora  inserisco la definizione in tabella 
			siSplit += 1
			' Each new split is captioned with the schedule description, which makes a header
			' above that schedule's cost and revenue pair.
			Me.gridGestione.InsertHorizontalSplit(siSplit)

			Me.gridGestione.Splits(siSplit).CaptionStyle.HorizontalAlignment = AlignHorzEnum.Center
			Me.gridGestione.Splits(siSplit).Caption = OrarioConfigurato.Descrizione
		Next

		With Me.gridGestione_colID
			.DataField = "ID"
			.Visibile = False
		End With

		With Me.gridGestione_colDataDa
			.IndiceDescrizione = 766 'decorrenza dal
			.DataField = "DataDa"
			.Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.Centro
			' These column widths are fixed fractions of the screen width, not scaled by the
			' form's width factor.
			.Width = My.Computer.Screen.Bounds.Width * 0.06
			.NumberFormat = "Short Date"
			.Locked = True
		End With

		With Me.gridGestione_colCommessaID
			.DataField = "CommessaID"
			.Visibile = False
		End With

		With Me.gridGestione_colCommessa
			.IndiceDescrizione = 322 'Commessa
			.DataField = "Commessa"
			.Width = My.Computer.Screen.Bounds.Width * 0.2
			.Locked = True
		End With

		With Me.gridGestione_colEdit
			.Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.Centro
			.ButtonStyle = True
			.Locked = True
			.Width = My.Computer.Screen.Bounds.Width * 0.03
			' Taken before the final split is inserted, so this index is the one that split
			' receives, and the edit and delete buttons land in that last split.
			.Split = Me.gridGestione.Splits.ColCount
		End With

		With Me.gridGestione_colDelete
			.Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.Centro
			.ButtonStyle = True
			.Locked = True
			.Width = My.Computer.Screen.Bounds.Width * 0.03
			.Split = Me.gridGestione.Splits.ColCount
		End With

		With Me.gridGestione_colElimina
			' A hidden flag used for logical deletion: the bound view filters out flagged rows,
			' and the rows stay in dtCostiRicavi.
			.DataField = "Elimina"
			.Visibile = False
		End With

		' Adds the trailing split, captioned "-", that holds the button columns.
		Me.gridGestione.InsertHorizontalSplit(Me.gridGestione.Splits.ColCount)
		Me.gridGestione.Splits(Me.gridGestione.Splits.ColCount - 1).Caption = "-"

		'configuro la griglia dei Movimenti
		With Me.gridGestione
			.AllowAddNew = False
			.AllowColMove = False
			.AllowColSelect = False
			.MaxRow = 15
			.PosizioneRiga = 1
			.PosizioneColonna = 1
			.Columns.Add(Me.gridGestione_colID)
			.Columns.Add(Me.gridGestione_colDataDa)
			.Columns.Add(Me.gridGestione_colCommessaID)
			.Columns.Add(Me.gridGestione_colCommessa)

			For Each dgncCostoOrario As Configurazioni.MyDataGridNumericColumn In dgncCostiOrari
				.Columns.Add(dgncCostoOrario)
				' Schedule splits show only their two narrow columns, so their horizontal scroll
				' bars are removed.
				.Splits(dgncCostoOrario.Split).HScrollBar.Style = ScrollBarStyleEnum.None
			Next

			For Each dgncRicavoOrario As Configurazioni.MyDataGridNumericColumn In dgncRicaviOrari
				.Columns.Add(dgncRicavoOrario)
				.Splits(dgncRicavoOrario.Split).HScrollBar.Style = ScrollBarStyleEnum.None
			Next

			.Columns.Add(Me.gridGestione_colEdit)
			.Columns.Add(Me.gridGestione_colDelete)
			.Columns.Add(Me.gridGestione_colElimina)

			.Splits(gridGestione_colEdit.Split).DisplayColumns(Me.gridGestione_colEdit).ButtonAlways = True
			.Splits(gridGestione_colEdit.Split).DisplayColumns(Me.gridGestione_colEdit).Style.ForegroundImage = Me.ConfigurazioniSoftware.imlStandard.Images("APRI")

			.Splits(Me.gridGestione_colDelete.Split).DisplayColumns(Me.gridGestione_colDelete).ButtonAlways = True
			.Splits(Me.gridGestione_colDelete.Split).DisplayColumns(Me.gridGestione_colDelete).Style.ForegroundImage = Me.ConfigurazioniSoftware.imlStandard.Images("ELIMINA")

		End With
		Me.Controls.Add(Me.gridGestione)

		' Binds through a view that hides rows marked for deletion and sorts by job order, then by
		' start date, so the visible order does not follow the order of the table.
		Dim dtvGriglia As New Data.DataView(Me.dtCostiRicavi, "NOT Elimina", "Commessa, DataDa", DataViewRowState.CurrentRows)
		Me.gridGestione.SetDataBinding(dtvGriglia, String.Empty, True)

	End Sub

	Private Sub gridGestione_ButtonClick(sender As Object, e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles gridGestione.ButtonClick
		If e.Column.DataColumn Is Me.gridGestione_colEdit Then
			'passo all'apertura della gestione del costo/ricavo
			Me.CostoRicavoOpen(Me.gridGestione_colID.Value)

		ElseIf e.Column.DataColumn Is Me.gridGestione_colDelete Then
			'---sono nella colonna di cancellazione di una riga, pertanto cancello il record
			Dim MarqueeStyleOriginale As MarqueeEnum = Me.gridGestione.MarqueeStyle   'salvo l'opzione di Marquee attuale
			' Highlights the whole row while the confirmation is open, so the user sees which
			' entry will be removed. The earlier style is restored whatever the answer.
			Me.gridGestione.MarqueeStyle = MarqueeEnum.HighlightRow

			' No is the default answer. Yes only sets the hidden Elimina flag, which makes the row
			' drop out of the filtered view.
			If MessageBox.Show(Me.ConfigurazioniSoftware.DescrizioniInLingua(Me.ConfigurazioniSoftware.Constants.Messages.EliminaRigaGrid), String.Empty,
			   MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then

				'cancello il record
				Me.gridGestione_colElimina.Value = True
			End If
			Me.gridGestione.MarqueeStyle = MarqueeStyleOriginale   'riassegno l'impostazione originale
			' Commits the pending cell edit to the bound row, so the filter applies right away.
			Me.gridGestione.UpdateData()

		End If
	End Sub

#End Region

#Region " BOTTONI "

	Private Sub btnAnnulla_Click(sender As System.Object, e As System.EventArgs) Handles btnAnnulla.Click
		Me.Close()
	End Sub

	Private Sub btnOK_Click(sender As System.Object, e As System.EventArgs) Handles btnOK.Click
		' Clearing the flag before Close stops FormClosing from asking whether to discard changes
		' that are being confirmed.
		Me.bModifica = False 'riporto a False per non scatenare annullo dopo
		Me.HasSaved = True

		Me.Close()
	End Sub

#End Region

#Region " TOOLBAR "

	Private Sub tlbStandard_ButtonClick(sender As System.Object, e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tlbStandard.ButtonClick
		Select Case e.Button.Tag.ToString
			Case "HELP"
				If Me.ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
					Me.ConfigurazioniSoftware.Help_Avvia("Anagrafica Dipendenti")
				Else
					Me.ConfigurazioniSoftware.Help_Avvia("Employees File")
				End If
		End Select
	End Sub

#End Region

#Region " COSTI RICAVI "

	Private Sub btnCostoRicavoNew_Click(sender As Object, e As EventArgs) Handles btnCostoRicavoNew.Click
		Me.CostoRicavoOpen()
	End Sub

	''' <summary>
	''' With ID 0 the dialog starts with an empty list and the result becomes a new row. A positive
	''' ID preloads that row.
	''' </summary>
	Private Sub CostoRicavoOpen(Optional ID As Integer = 0)
		Dim fCostoRicavo As New CostoRicavoGestione

		With fCostoRicavo
			.ConfigurazioniSoftware = Me.ConfigurazioniSoftware
			.OrariConfiguratiInArchivio = Me.OrariConfiguratiInArchivio

			.CostiRicavi = New List(Of Configurazioni.CostoRicavoClass)

			If ID > 0 Then
				Dim dvFiltrato As New Data.DataView(Me.dtCostiRicavi, "ID = " & ID.ToString, String.Empty, DataViewRowState.CurrentRows)
				If dvFiltrato.Count > 0 Then
					' The first list item carries only the row's start date and job order; the
					' items after it carry per-schedule rates.
					Dim CostoRicavo As New Configurazioni.CostoRicavoClass
					Dim bScrivi As Boolean = False
					With dvFiltrato
						CostoRicavo.DataDa = CType(.Item(0)("DataDa"), DateTime)
						CostoRicavo.CommessaID = CType(.Item(0)("CommessaID"), Integer)
					End With
					fCostoRicavo.CostiRicavi.Add(CostoRicavo)

					For Each dcColonna As DataColumn In dvFiltrato.Table.Columns
						If dcColonna.ColumnName.StartsWith("Costo") Then
							CostoRicavo = New Configurazioni.CostoRicavoClass
							' The schedule ID is the text after the underscore, so Costo_3 gives
							' OrarioID 3. A suffix that is not an integer makes Integer.Parse
							' throw.
							CostoRicavo.OrarioID = Integer.Parse(dcColonna.ColumnName.Split("_")(1))
							bScrivi = False

							' A schedule is passed on only when its cost or revenue is non-null
							' and greater than zero; zero and empty rates are left out.
							If Not dvFiltrato.Item(0)("Costo_" & CostoRicavo.OrarioID) Is System.DBNull.Value AndAlso CType(dvFiltrato.Item(0)("Costo_" & CostoRicavo.OrarioID), Double) > 0 Then
								CostoRicavo.Costo = CType(dvFiltrato.Item(0)("Costo_" & CostoRicavo.OrarioID), Double)
								bScrivi = True
							End If
							If Not dvFiltrato.Item(0)("Ricavo_" & CostoRicavo.OrarioID) Is System.DBNull.Value AndAlso CType(dvFiltrato.Item(0)("Ricavo_" & CostoRicavo.OrarioID), Double) > 0 Then
								CostoRicavo.Ricavo = CType(dvFiltrato.Item(0)("Ricavo_" & CostoRicavo.OrarioID), Double)
								bScrivi = True
							End If
							If bScrivi Then
								fCostoRicavo.CostiRicavi.Add(CostoRicavo)
							End If

						End If
					Next
				End If
			End If
			.ShowDialog()

			' Nothing is written back if the dialog was cancelled or returned an empty list.
			If .HasSaved AndAlso .CostiRicavi.Count > 0 Then
				Dim drRigaAgg As Data.DataRow = Nothing
				Dim ID_Nuovo As Integer = ID
				If ID > 0 Then
					Dim dvFiltrato As New Data.DataView(Me.dtCostiRicavi, "ID = " & ID.ToString, String.Empty, DataViewRowState.CurrentRows)
					' A row deleted from the table in the meantime is recreated with the same ID.
					If dvFiltrato.Count > 0 Then		'Il record deve già esistere
						drRigaAgg = dvFiltrato.Item(0).Row
					Else
						drRigaAgg = Me.dtCostiRicavi.Rows.Add()
					End If
				Else
					'Calcolo il numero progressivo
					Dim dvVerifica As New Data.DataView(Me.dtCostiRicavi, String.Empty, "ID DESC", DataViewRowState.CurrentRows)
					If dvVerifica.Count > 0 Then
						ID_Nuovo = CType(dvVerifica.Item(0)("ID"), Integer) + 1
					Else
						ID_Nuovo = 1
					End If
					drRigaAgg = Me.dtCostiRicavi.Rows.Add()
				End If

				drRigaAgg.Item("ID") = ID_Nuovo

				drRigaAgg.Item("DataDa") = .CostiRicavi(0).DataDa
				drRigaAgg.Item("CommessaID") = .CostiRicavi(0).CommessaID
				If .CostiRicavi(0).CommessaID > 0 Then
					drRigaAgg.Item("Commessa") = Me.GestioneCommesse.GetCommessa_ByCodice(.CostiRicavi(0).CommessaID).Descrizione
				Else
					' A job order ID of 0 stands for all job orders and is shown with its language
					' text instead of a lookup.
					drRigaAgg.Item("Commessa") = Me.ConfigurazioniSoftware.DescrizioniInLingua(848) 'Tutte le Commesse
				End If
				drRigaAgg.Item("Elimina") = False

				For Each dcColonna As DataColumn In drRigaAgg.Table.Columns
					' Clears every rate first, so a schedule removed in the dialog does not keep
					' its old values in the row.
					If dcColonna.ColumnName.StartsWith("Costo") OrElse dcColonna.ColumnName.StartsWith("Ricavo") Then
						drRigaAgg.Item(dcColonna) = DBNull.Value
					End If
				Next

				' Writes each returned item into the Costo_ and Ricavo_ columns named after its
				' OrarioID.
				For Each CostoRicavo As Configurazioni.CostoRicavoClass In .CostiRicavi
					drRigaAgg.Item("Costo_" & CostoRicavo.OrarioID) = CostoRicavo.Costo
					drRigaAgg.Item("Ricavo_" & CostoRicavo.OrarioID) = CostoRicavo.Ricavo
				Next

				' Marks unconfirmed changes, so closing without OK will ask before leaving.
				Me.bModifica = True
			End If

			' ShowDialog does not dispose the dialog when it closes, so it is released here after
			' its results have been read.
			.Dispose()
		End With
	End Sub


#End Region
End Class
