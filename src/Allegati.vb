''' <summary>
''' Files attached to one employee. The dialog works on a copy of AllegatiList: Aggiungi adds the
''' chosen files (each path once), Rimuovi removes the selected one, Apri or a double-click opens it
''' with the system's viewer. OK sets bSeleziona and replaces AllegatiList with the edited list;
''' Annulla leaves the caller's list untouched. ConfigurazioniSoftware, txtCognomeNome.Text and
''' AllegatiList must be set before the form is shown.
''' </summary>
Public Class Allegati
	Inherits Configurazioni.MyForm

	Public Property ConfigurazioniSoftware() As Configurazioni.ConfigurazioniSoftware

	''' <summary>
	''' Read on load; on OK replaced by the edited list.
	''' </summary>
	Public Property AllegatiList As New List(Of Configurazioni.AllegatoDipendenteClass)

	''' <summary>
	''' Set only by OK.
	''' </summary>
	Public Property bSeleziona As Boolean = False

	''' <summary>
	''' The employee's surname and name, filled by the caller and shown read-only at the top.
	''' </summary>
	Public ReadOnly txtCognomeNome As New Configurazioni.MyTextBox(1)
	Private ReadOnly lblCognomeNome As New Configurazioni.MyLabel(1)

	Private WithEvents lstAllegati As New ListBox
	Private WithEvents btnAggiungi As New Configurazioni.MyButton(1)
	Private WithEvents btnRimuovi As New Configurazioni.MyButton(1)
	Private WithEvents btnApri As New Configurazioni.MyButton(1)
	Private WithEvents btnOK As New Configurazioni.MyButton(1)
	Private WithEvents btnAnnulla As New Configurazioni.MyButton(1)

	''' <summary>
	''' The list being edited; it becomes AllegatiList only on OK.
	''' </summary>
	Private ReadOnly ListaLavoro As New List(Of Configurazioni.AllegatoDipendenteClass)

#Region " FORM "

	Private Sub Form_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
		Me.ConfigurazioniSoftware.DefinizioneObjStd(Me, "")
		Me.Text = Me.ConfigurazioniSoftware.DescrizioniInLingua(811) _
				& Space(1) & "(" & Me.ConfigurazioniSoftware.DescrizioniInLingua(1) _
				& Space(1) & ConfigurazioniSoftware.Constants.Application.Versione & ")"

		Dim fW As Double = Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
		Dim fH As Double = Me.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo

		With Me.lblCognomeNome
			.IndiceDescrizione = 816 'Cognome e nome
			.PosizioneRiga = 1
			.PosizioneColonna = 1
		End With
		Me.Controls.Add(Me.lblCognomeNome)

		With Me.txtCognomeNome
			.PosizioneRiga = 1
			.PosizioneColonna = 2
			.Width = CInt(350 * fW)
			.Enabled = False
		End With
		Me.Controls.Add(Me.txtCognomeNome)

		If Me.AllegatiList IsNot Nothing Then Me.ListaLavoro.AddRange(Me.AllegatiList)
		With Me.lstAllegati
			.DisplayMember = "Descrizione"
			.HorizontalScrollbar = True
			.IntegralHeight = False
			.Size = New Size(CInt(450 * fW), CInt(250 * fH))
		End With
		Me.Controls.Add(Me.lstAllegati)

		Me.btnAggiungi.IndiceDescrizione = 860 'Aggiungi
		Me.Controls.Add(Me.btnAggiungi)
		Me.btnRimuovi.IndiceDescrizione = 861 'Rimuovi
		Me.Controls.Add(Me.btnRimuovi)
		Me.btnApri.IndiceDescrizione = 862 'Apri
		Me.Controls.Add(Me.btnApri)

		Me.btnOK.IndiceDescrizione = 17 'Conferma
		Me.Controls.Add(Me.btnOK)
		Me.btnAnnulla.IndiceDescrizione = 9 'Annulla
		Me.Controls.Add(Me.btnAnnulla)
		Me.CancelButton = Me.btnAnnulla

		Me.ConfiguraOggetti()
		Me.AggiornaLista()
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

#End Region

#Region " CONFIGURAZIONE "

	''' <summary>
	''' The list goes below the name, the three file buttons in a column at its right, OK and
	''' Annulla below the list, right-aligned to the file buttons; they size the form.
	''' </summary>
	Private Sub ConfiguraOggetti()
		Me.ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

		Dim fW As Double = Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
		Dim fH As Double = Me.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo

		Me.lstAllegati.Location = New Point(Me.lblCognomeNome.Left, Me.txtCognomeNome.Bottom + CInt(10 * fH))
		Dim Larghezza As Integer = Math.Max(Me.btnAggiungi.Width, Math.Max(Me.btnRimuovi.Width, Me.btnApri.Width))
		Dim Alto As Integer = Me.lstAllegati.Top
		For Each Bottone As Button In {Me.btnAggiungi, Me.btnRimuovi, Me.btnApri}
			Bottone.Bounds = New Rectangle(Me.lstAllegati.Right + CInt(10 * fW), Alto, Larghezza, Bottone.Height)
			Alto = Bottone.Bottom + CInt(8 * fH)
		Next

		Me.btnAnnulla.Top = Me.lstAllegati.Bottom + CInt(10 * fH)
		Me.btnAnnulla.Left = Me.btnAggiungi.Right - Me.btnAnnulla.Width
		Me.btnOK.Top = Me.btnAnnulla.Top
		Me.btnOK.Left = Me.btnAnnulla.Left - Me.btnOK.Width - CInt(30 * fW)

		Me.ClientSize = New Size(Math.Max(Me.btnAnnulla.Right, Me.txtCognomeNome.Right) + CInt(10 * fW), Me.btnAnnulla.Bottom + CInt(10 * fH))

		'carico l'immagine di sfondo
		If Me.ConfigurazioniSoftware.CurrentOptions.FileSfondo.Length > 0 AndAlso IO.File.Exists(Me.ConfigurazioniSoftware.CurrentOptions.FileSfondo) Then
			Me.BackgroundImage = System.Drawing.Image.FromFile(Me.ConfigurazioniSoftware.CurrentOptions.FileSfondo)
		End If

		Me.CenterToScreen()
	End Sub

#End Region

#Region " ALLEGATI "

	''' <summary>
	''' Shows the working list and keeps the selection at Indice (clamped); Rimuovi and Apri need a
	''' selected file.
	''' </summary>
	Private Sub AggiornaLista(Optional Indice As Integer = 0)
		Me.lstAllegati.BeginUpdate()
		Me.lstAllegati.Items.Clear()
		Me.lstAllegati.Items.AddRange(Me.ListaLavoro.ToArray)
		Me.lstAllegati.EndUpdate()
		Me.lstAllegati.SelectedIndex = Math.Min(Indice, Me.lstAllegati.Items.Count - 1)
		Me.lstAllegati_SelectedIndexChanged(Me.lstAllegati, EventArgs.Empty)
	End Sub

	Private Sub lstAllegati_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstAllegati.SelectedIndexChanged
		Me.btnRimuovi.Enabled = Me.lstAllegati.SelectedIndex >= 0
		Me.btnApri.Enabled = Me.lstAllegati.SelectedIndex >= 0
	End Sub

	''' <summary>
	''' Each chosen file becomes an attachment (full path, file name as description); a path
	''' already in the list is not added again.
	''' </summary>
	Private Sub btnAggiungi_Click(sender As Object, e As EventArgs) Handles btnAggiungi.Click
		Using Scelta As New OpenFileDialog With {.Multiselect = True, .Title = Me.ConfigurazioniSoftware.DescrizioniInLingua(863), .CheckFileExists = True}
			If Scelta.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
			For Each Percorso As String In Scelta.FileNames
				If Me.ListaLavoro.Exists(Function(a) String.Equals(a.Percorso, Percorso, StringComparison.OrdinalIgnoreCase)) Then Continue For
				Me.ListaLavoro.Add(New Configurazioni.AllegatoDipendenteClass With {.Percorso = Percorso, .Descrizione = IO.Path.GetFileName(Percorso)})
			Next
		End Using
		Me.AggiornaLista(Me.ListaLavoro.Count - 1)
	End Sub

	Private Sub btnRimuovi_Click(sender As Object, e As EventArgs) Handles btnRimuovi.Click
		Dim Indice As Integer = Me.lstAllegati.SelectedIndex
		If Indice < 0 Then Exit Sub
		Me.ListaLavoro.Remove(DirectCast(Me.lstAllegati.SelectedItem, Configurazioni.AllegatoDipendenteClass))
		Me.AggiornaLista(Indice)
	End Sub

	Private Sub btnApri_Click(sender As Object, e As EventArgs) Handles btnApri.Click
		Me.ApriAllegato()
	End Sub

	Private Sub lstAllegati_DoubleClick(sender As Object, e As EventArgs) Handles lstAllegati.DoubleClick
		Me.ApriAllegato()
	End Sub

	''' <summary>
	''' Opens the selected file with the system's viewer; a missing file or a failed start is
	''' reported.
	''' </summary>
	Private Sub ApriAllegato()
		Dim Allegato As Configurazioni.AllegatoDipendenteClass = TryCast(Me.lstAllegati.SelectedItem, Configurazioni.AllegatoDipendenteClass)
		If Allegato Is Nothing Then Exit Sub
		Dim Titolo As String = Me.ConfigurazioniSoftware.DescrizioniInLingua(Me.ConfigurazioniSoftware.Constants.Messages.Attenzione)
		If Not IO.File.Exists(Allegato.Percorso) Then
			MessageBox.Show(Me.ConfigurazioniSoftware.DescrizioniInLingua(870) & Environment.NewLine & Allegato.Percorso, Titolo, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
			Exit Sub
		End If
		Try
			Configurazioni.ConfigurazioniSoftware.ApriConVisualizzatore(Allegato.Percorso)
		Catch ex As Exception When TypeOf ex Is ComponentModel.Win32Exception OrElse TypeOf ex Is InvalidOperationException OrElse TypeOf ex Is IO.FileNotFoundException
			MessageBox.Show(ex.Message & Environment.NewLine & Allegato.Percorso, Titolo, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
		End Try
	End Sub

#End Region

#Region " BOTTONI "

	Private Sub btnOK_Click(sender As System.Object, e As System.EventArgs) Handles btnOK.Click
		Me.AllegatiList = New List(Of Configurazioni.AllegatoDipendenteClass)(Me.ListaLavoro)
		Me.bSeleziona = True
		Me.Close()
	End Sub

	Private Sub btnAnnulla_Click(sender As System.Object, e As System.EventArgs) Handles btnAnnulla.Click
		Me.Close()
	End Sub

#End Region

End Class
