''' <summary>
''' Employee register form. Every control is created in code, laid out by row and column positions,
''' and bound to archive fields through DataField. One dispatcher, FunzioniToolbar, serves the
''' toolbar buttons, the shortcut keys and Load. The current employee lives in RowDipendente and the
''' visible fields. Standard hours, costs and revenues, reminders, residual hours and attachments
''' live in side tables and lists: AggiornaGrid reloads them and the SALVA branch writes them back.
''' bModifica tracks unsaved edits and guards every action that would discard them.
''' </summary>
Public Class Anagrafica

    ''' <summary>
    ''' Must be assigned before the form loads. Dipendenti_Load reads it at once for the title and
    ''' hands it to every manager object, so a form shown without it fails at the first localized
    ''' caption.
    ''' </summary>
    Public Property ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware

    Private ReadOnly FunzioniFiles As New FunzioniComuni.GestioneFiles
    Private ReadOnly FunzioniStringhe As New FunzioniComuni.FormattaStringhe
    ''' <summary>
    ''' Backing field of RicercaDaMenu; in this class it is only read and written through that
    ''' property.
    ''' </summary>
    Private _RicercaDaMenu As Boolean = False

#Region "Database"

    ''' <summary>
    ''' Employee archive manager. Its dtArchivio table is the in-memory archive: its row count
    ''' decides between search and new record at load. The navigation combo is bound from its Load,
    ''' SALVA adds rows to it and ELIMINA removes them, each time before SaveTable persists the
    ''' table.
    ''' </summary>
    Private ReadOnly GestioneDipendenti As New Configurazioni.Dipendenti
    Private ReadOnly GestioneCommesse As New Configurazioni.Commesse
    Private ReadOnly GestioneAppunti As New Configurazioni.Appunti

    'Panels per schema videata
    Private ReadOnly PanelRow1 As New Configurazioni.MyPanel
    Private ReadOnly PanelRow2 As New Configurazioni.MyPanel
    Private ReadOnly PanelRow3 As New Configurazioni.MyPanel
    Private ReadOnly PanelRow4 As New Configurazioni.MyPanel
    Private ReadOnly PanelRow5 As New Configurazioni.MyPanel
    Private ReadOnly PanelRow6 As New Configurazioni.MyPanel
    Private ReadOnly PanelRow7 As New Configurazioni.MyPanel

    'Anagrafica
    Private ReadOnly lblCodice As New Configurazioni.MyLabel(1)
    Private ReadOnly lblCognome As New Configurazioni.MyLabel(1)
    Private ReadOnly lblNome As New Configurazioni.MyLabel(1)
    Private ReadOnly lblIndirizzo As New Configurazioni.MyLabel(1)
    Private ReadOnly lblCap As New Configurazioni.MyLabel(1)
    Private ReadOnly lblCitta As New Configurazioni.MyLabel(1)
    Private ReadOnly lblProvincia As New Configurazioni.MyLabel(1)
    Private ReadOnly lblTelefono As New Configurazioni.MyLabel(1)
    Private ReadOnly lblCellulare As New Configurazioni.MyLabel(1)
    Private ReadOnly lblMail As New Configurazioni.MyLabel(1)
    Private ReadOnly lblNote As New Configurazioni.MyLabel(1)

    ''' <summary>
    ''' Employee code, never typed by the user. An empty code means the record on screen is new:
    ''' SALVA then fills it from GetFreeNumber, and AggiornaGrid, ELIMINA and navigation only load
    ''' or delete related data when it holds text.
    ''' </summary>
    Private ReadOnly txtCodice As New Configurazioni.MyNumericBox
    Private ReadOnly txtCognome As New Configurazioni.MyTextBox(1)
    Private ReadOnly txtNome As New Configurazioni.MyTextBox(1)
    Private ReadOnly txtIndirizzo As New Configurazioni.MyTextBox(1)
    Private ReadOnly txtCap As New Configurazioni.MyTextBox(1)
    Private ReadOnly txtCitta As New Configurazioni.MyTextBox(1)
    Private ReadOnly txtProvincia As New Configurazioni.MyTextBox(1)
    Private ReadOnly txtTelefono As New Configurazioni.MyTextBox(1)
    Private ReadOnly txtCellulare As New Configurazioni.MyTextBox(1)
    Private ReadOnly txtMail As New Configurazioni.MyTextBox(1)
    Private ReadOnly txtNote As New Configurazioni.MyTextBox(1)

    Private ReadOnly lblContrattoDescrizione As New Configurazioni.MyLabel(1)
    Private ReadOnly cmbContrattoDescrizione As New Configurazioni.MyComboBox(1)
    Private ReadOnly lblContrattoNote As New Configurazioni.MyLabel(1)
    Private ReadOnly txtContrattoNote As New Configurazioni.MyTextBox(1)
    Private ReadOnly lblSquadra As New Configurazioni.MyLabel(1)
    Private ReadOnly cmbSquadra As New Configurazioni.MyComboBox(1)

    'Orari configurati standard
    Private ReadOnly panelOrariAltro As New Configurazioni.MyPanel

    ''' <summary>
    ''' Hour configurations loaded with True as the second Load argument; they are only handed to
    ''' the residual-hours dialog as the choices it offers.
    ''' </summary>
    Private OrariWithResiduo_ConfiguratiInArchivio As New List(Of Configurazioni.OrarioConfigurazioneClass)
    Private ReadOnly btnOreResidui As New Configurazioni.MyButton(1)
    ''' <summary>
    ''' Residual hours of the current employee. AggiornaGrid replaces it with the stored ones, and
    ''' so does the residual-hours dialog when it reports HasSaved. NUOVO clears it, and SALVA
    ''' writes it through SaveOrariResidui.
    ''' </summary>
    Private OrariResiduiList As New List(Of Configurazioni.OrarioResiduoClass)


    Private ReadOnly GestioneCostiRicavi As New Configurazioni.CostiRicavi
    ''' <summary>
    ''' Costs and revenues grouped one row per (ID, DataDa) pair, with a Costo_ and a Ricavo_ column
    ''' for each hour configuration code. AggiornaGrid builds the columns once and refills the rows.
    ''' The costs dialog may replace the whole table, and SALVA turns its rows back into
    ''' CostoRicavoClass items.
    ''' </summary>
    Private dtCostiRicavi As New DataTable
    Private ReadOnly btnOreImporti As New Configurazioni.MyButton(1)

    'DATE
    Private ReadOnly lblDataNascita As New Configurazioni.MyLabel(1)
    Private ReadOnly lblDataAssunzione As New Configurazioni.MyLabel(1)
    Private ReadOnly lblDataLicenziamento As New Configurazioni.MyLabel(1)
    Private ReadOnly txtDataNascita As New Configurazioni.MyDateBox
    Private ReadOnly txtDataAssunzione As New Configurazioni.MyDateBox
    Private ReadOnly txtDataLicenziamento As New Configurazioni.MyDateBox
    ''' <summary>
    ''' Linked to txtDataLicenziamento in Load through txtControlData; together they show the "no
    ''' dismissal date" state handled in AggiornaGrid and SALVA.
    ''' </summary>
    Private ReadOnly lnkNoDataLicenziamento As New Configurazioni.MyLink_NoData


    'Tipo Assunzione
    Private ReadOnly panelTipoAssunzione As New Configurazioni.MyPanel
    Private ReadOnly lblTipoAssunzione As New Configurazioni.MyLabel(1)
    Private ReadOnly cmbTipoAssunzione As New Configurazioni.MyComboBox(1)

    'Assunzione diretta: Matricola, Livello, Qualifica
    Private ReadOnly lblMatricola As New Configurazioni.MyLabel(1)
    Private ReadOnly lblLivello As New Configurazioni.MyLabel(1)
    Private ReadOnly lblQualifica As New Configurazioni.MyLabel(1)

    Private ReadOnly txtMatricola As New Configurazioni.MyTextBox(1)
    Private ReadOnly txtLivello As New Configurazioni.MyTextBox(1)
    Private ReadOnly cmbQualifica As New Configurazioni.MyComboBox(1)


    'Subappalto: Autorizzazione, Generalità Committente
    Private ReadOnly lblAutorizzazioneSubAppalto As New Configurazioni.MyLabel(1)
    Private ReadOnly lblGeneralitaCommittente As New Configurazioni.MyLabel(1)

    Private ReadOnly txtAutorizzazioneSubAppalto As New Configurazioni.MyTextBox(1)
    Private ReadOnly txtGeneralitaCommittente As New Configurazioni.MyTextBox(1)


    'Foto
    Private ReadOnly panelFoto As New Configurazioni.MyPanel
    Private ReadOnly picFoto As New PictureBox
    Private WithEvents btnFoto As New Configurazioni.MyButton(1)
    Private WithEvents btnNoFoto As New Configurazioni.MyButton(1)
    Private WithEvents btnFotoIngrandisci As New Configurazioni.MyButton(1)

    Private ReadOnly txtFoto As New Configurazioni.MyTextBox(1)
    ''' <summary>
    ''' Single viewer instance reused by every enlarge click; its properties are set again before
    ''' each ShowDialog.
    ''' </summary>
    Private ReadOnly dllVisualizzaFoto As New VisualizzatoreImmagini.Visualizza
    Private WithEvents btnScan As New Configurazioni.MyButton(1)

    'Orari standard
    Private ReadOnly dtGiorni As New DataTable
    Private ReadOnly gridOreStandard As New Configurazioni.MyDataGrid
    Private ReadOnly gridOreStandard_colGiorno As New Configurazioni.MyDataGridTextColumn
    ''' <summary>
    ''' Starts True, but DefinizioneGrid resets it and sets it back only when at least one hour
    ''' column is created. Afterwards it decides where panelOrariAltro goes and whether the hours
    ''' grid is visible. It also decides whether AggiornaGrid loads standard hours.
    ''' </summary>
    Private DefinisciOrariStandard As Boolean = True
    Private ReadOnly GestioneOrariConfigurazione As New Configurazioni.OrariConfigurazione
    ''' <summary>
    ''' Loaded in Dipendenti_Load before DefinizioneGrid runs, because DefinizioneGrid loops over it
    ''' to create the hour columns; a Nothing value at that point would fail the loop.
    ''' </summary>
    Private OrariConfiguratiInArchivio As List(Of Configurazioni.OrarioConfigurazioneClass)

    'Allegati
    Private AllegatiList As New List(Of Configurazioni.AllegatoDipendenteClass)

    'Scadenze
    Private ReadOnly gridScadenze As New Configurazioni.MyDataGrid
    Private ReadOnly gridScadenze_colNote As New Configurazioni.MyDataGridTextColumn
    Private ReadOnly gridScadenze_colData As New Configurazioni.MyDataGridTextColumn
    Private ReadOnly gridScadenze_colDeleteRow As New Configurazioni.MyDataGridDeleteRowColumn
    Private ReadOnly gridScadenze_colDaSegnalare As New Configurazioni.MyDataGridCheckBoxColumn
    Private ReadOnly gridScadenze_colElimina As New Configurazioni.MyDataGridCheckBoxColumn
    ''' <summary>
    ''' Reminder rows. ID is DBNull for rows typed into the grid, DataSegnalazioneOld keeps the date
    ''' as loaded so the save can address the stored record, and Elimina marks rows to delete. The
    ''' grid sees the table through a DataView that hides Elimina rows.
    ''' </summary>
    Private ReadOnly dtScadenze As New DataTable

    'Tabelle di appoggio
    Private ReadOnly GlobalGestione As New Configurazioni.GlobalCollections

#End Region
#Region "Toolbar"

    Private ReadOnly tlbStandard As New Configurazioni.MyToolBar
    Private ReadOnly tlbSep1 As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnNuovo As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnSalva As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnAbbandona As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnElimina As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnTrova As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnVideo As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnStampa As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnHelp As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnPrimo As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnPrecedente As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnSuccessivo As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnUltimo As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnAllegati As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnWord As New Configurazioni.MyToolBarButton

#End Region

    Private ReadOnly btnAnnulla As New Configurazioni.MyButton(1)
    ''' <summary>
    ''' Archive row of the employee on screen. SALVA writes edits into it for existing codes,
    ''' ABBANDONA and the print path refill the form from it, and ELIMINA removes it from
    ''' dtArchivio. Navigation, search and every save set it.
    ''' </summary>
    Private RowDipendente As DataRow
    ''' <summary>
    ''' Hidden combo bound to the employee list by Codice. Its SelectedIndex is the cursor used by
    ''' PRIMO, PRECEDENTE, SUCCESSIVO and ULTIMO, and its text is synced to the current code after a
    ''' save or a search.
    ''' </summary>
    Private ReadOnly cmbDipendentiMuovi As New ComboBox
    ''' <summary>
    ''' Unsaved-changes flag. Key presses that change a field set it, and so do photo, reminder,
    ''' attachment, residual and cost edits. Save, abandon, delete and every navigation clear it.
    ''' While it is set, leaving the record first asks for confirmation.
    ''' </summary>
    Private bModifica As Boolean

    ''' <summary>
    ''' Builds the whole form, and the order matters. Managers get ConfigurazioniSoftware before any
    ''' Load. OrariConfiguratiInArchivio is loaded before DefinizioneGrid, and DefinizioneGrid runs
    ''' before panelOrariAltro is placed because it decides DefinisciOrariStandard. ConfiguraOggetti
    ''' runs after every control is added, since it positions controls from each other's sizes. The
    ''' final FunzioniToolbar call needs the navigation combo already bound.
    ''' </summary>
    Private Sub Dipendenti_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' These controls are ReadOnly fields, not WithEvents, so their handlers are attached here
        ' with AddHandler. cmbTipoAssunzione's handler is in place before its data source is set
        ' further down.
        AddHandler tlbStandard.ButtonClick, AddressOf tlbStandard_ButtonClick
        AddHandler cmbTipoAssunzione.SelectedIndexChanged, AddressOf cmbTipoAssunzione_SelectedIndexChanged
        AddHandler btnOreImporti.Click, AddressOf btnOreImporti_Click
        AddHandler btnOreResidui.Click, AddressOf btnOreResidui_Click
        AddHandler txtDataLicenziamento.ValueChanged, AddressOf txtDate_ValueChanged
        AddHandler gridScadenze.BeforeColUpdate, AddressOf gridScadenze_BeforeColUpdate
        AddHandler gridScadenze.ButtonClick, AddressOf gridScadenze_ButtonClick
        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click

        ' Kept hidden while controls are built and laid out; shown again just before the first
        ' search or new record.
        Me.Visible = False
        ConfigurazioniSoftware.DefinizioneObjStd(Me, "")
        ' Title made of two localized descriptions and the application version, all read from
        ' ConfigurazioniSoftware.
        Me.Text = ConfigurazioniSoftware.DescrizioniInLingua(38) & " (" & ConfigurazioniSoftware.DescrizioniInLingua(1) & " " & ConfigurazioniSoftware.Constants.Application.Versione & ")"

        GestioneDipendenti.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestioneCommesse.ConfigurazioniSoftware = ConfigurazioniSoftware
        GlobalGestione.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestioneAppunti.ConfigurazioniSoftware = ConfigurazioniSoftware

        'Toolbar Standard
        With tlbStandard.Buttons
            ' The Add order gives the left-to-right toolbar order. Each button's Tag is the string
            ' tlbStandard_ButtonClick switches on, and IndiceDescrizione picks its localized text.
            .Add(tlbBtnHelp)
            .Add(tlbBtnNuovo)
            .Add(tlbBtnSalva)
            .Add(tlbBtnAbbandona)
            .Add(tlbBtnElimina)
            .Add(tlbSep1)
            .Add(tlbBtnPrimo)
            .Add(tlbBtnPrecedente)
            .Add(tlbBtnSuccessivo)
            .Add(tlbBtnUltimo)
            .Add(tlbBtnTrova)
            .Add(tlbBtnVideo)
            .Add(tlbBtnStampa)
            .Add(tlbBtnWord)
            .Add(tlbBtnAllegati)
        End With
        tlbStandard.ImageList = ConfigurazioniSoftware.imlStandard
        With tlbBtnHelp
            .ImageKey = "HELP"
            .IndiceDescrizione = 3
            .Tag = "HELP"
        End With
        With tlbBtnNuovo
            .ImageKey = "NUOVO"
            .IndiceDescrizione = 39
            .Tag = "NUOVO"
        End With
        With tlbBtnSalva

            .ImageKey = "SALVA"
            .IndiceDescrizione = 40
            .Tag = "SALVA"
        End With
        With tlbBtnAbbandona
            .ImageKey = "ABBANDONA"
            .IndiceDescrizione = 41
            .Tag = "ABBANDONA"
        End With
        With tlbBtnElimina
            .ImageKey = "ELIMINA"
            .IndiceDescrizione = 42
            .Tag = "ELIMINA"
        End With
        tlbSep1.Style = Windows.Forms.ToolBarButtonStyle.Separator
        With tlbBtnPrimo
            .ImageKey = "PRIMO"
            .IndiceDescrizione = 43
            .Tag = "PRIMO"
        End With
        With tlbBtnPrecedente
            .ImageKey = "PRECEDENTE"
            .IndiceDescrizione = 44
            .Tag = "PRECEDENTE"
        End With
        With tlbBtnSuccessivo
            .ImageKey = "SUCCESSIVO"
            .IndiceDescrizione = 45
            .Tag = "SUCCESSIVO"
        End With
        With tlbBtnUltimo
            .ImageKey = "ULTIMO"
            .IndiceDescrizione = 46
            .Tag = "ULTIMO"
        End With
        With tlbBtnTrova
            .ImageKey = "TROVA"
            .IndiceDescrizione = 47
            .Tag = "TROVA"
        End With
        With tlbBtnVideo
            .ImageKey = "VIDEO"
            .IndiceDescrizione = 48
            .Tag = "VIDEO"
        End With
        With tlbBtnStampa
            .ImageKey = "STAMPA"
            .IndiceDescrizione = 49
            .Tag = "STAMPA"
        End With
        With tlbBtnWord
            .ImageKey = "WORD"
            .IndiceDescrizione = 833
            .Tag = "WORD"
        End With
        ' The attachments button uses the ATTACH image, but its Tag is ALLEGATI, the value the
        ' click dispatcher and FunzioniToolbar expect.
        With tlbBtnAllegati
            .ImageKey = "ATTACH"
            .IndiceDescrizione = 811
            .Tag = "ALLEGATI"
        End With

        Me.Controls.Add(tlbStandard)

        'Panels
        With PanelRow1
            ' Each row panel takes the next PosizioneRiga of the form (PanelRow2 is PanelRow1 + 1,
            ' and so on). Controls inside a panel restart at row 1, column 1 and chain their
            ' column from the previous control.
            .PosizioneRiga = 1
            .Style.Border = DevComponents.DotNetBar.eStyleBorderType.None
            .Tag = "NOBORDER-SPACEMIN"
        End With
        Me.Controls.Add(PanelRow1)

        'Codice, cognome, nome
        With lblCodice
            .IndiceDescrizione = 50
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            PanelRow1.Controls.Add(lblCodice)
        End With
        With txtCodice
            .PosizioneRiga = lblCodice.PosizioneRiga
            .PosizioneColonna = 2
            .DataField = "Codice"
            ' Widths are fractions of the screen width stored into Integer sizes. On a 1920-pixel
            ' screen 0.07 gives 134.4, kept as 134, while the name boxes at 0.28 get 537.6,
            ' rounded to 538.
            .Definisci_Limiti(9999999, 0, 0)
            .Width = My.Computer.Screen.Bounds.Width * 0.07
            ' Disabled because SALVA assigns the code; the field still shows the archive value
            ' through its DataField.
            .Enabled = False
            PanelRow1.Controls.Add(txtCodice)
        End With
        With lblCognome
            .IndiceDescrizione = 51
            .PosizioneRiga = lblCodice.PosizioneRiga
            .PosizioneColonna = txtCodice.PosizioneColonna + 1
            PanelRow1.Controls.Add(lblCognome)
        End With
        With txtCognome
            .PosizioneRiga = lblCognome.PosizioneRiga
            .PosizioneColonna = lblCognome.PosizioneColonna + 1
            .DataField = "Cognome"
            .Definisci_MaxLenght(100)
            .Width = My.Computer.Screen.Bounds.Width * 0.28
            PanelRow1.Controls.Add(txtCognome)
        End With
        With lblNome
            .IndiceDescrizione = 52
            .PosizioneRiga = lblCognome.PosizioneRiga
            .PosizioneColonna = txtCognome.PosizioneColonna + 1
            PanelRow1.Controls.Add(lblNome)
        End With
        With txtNome
            .PosizioneRiga = lblNome.PosizioneRiga
            .PosizioneColonna = lblNome.PosizioneColonna + 1
            .DataField = "Nome"
            .Definisci_MaxLenght(100)
            .Width = My.Computer.Screen.Bounds.Width * 0.28
            PanelRow1.Controls.Add(txtNome)
        End With

        'Indirizzo
        With PanelRow2
            .PosizioneRiga = PanelRow1.PosizioneRiga + 1
            .Style.Border = DevComponents.DotNetBar.eStyleBorderType.None
            .Tag = "NOBORDER-SPACEMIN"
        End With
        Me.Controls.Add(PanelRow2)
        With lblIndirizzo
            .IndiceDescrizione = 53
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            PanelRow2.Controls.Add(lblIndirizzo)
        End With
        With txtIndirizzo
            .PosizioneRiga = lblIndirizzo.PosizioneRiga
            .PosizioneColonna = lblIndirizzo.PosizioneColonna + 1
            .DataField = "Indirizzo"
            .Definisci_MaxLenght(100)
            PanelRow2.Controls.Add(txtIndirizzo)
        End With

        'CAP
        With PanelRow3
            .PosizioneRiga = PanelRow2.PosizioneRiga + 1
            .Style.Border = DevComponents.DotNetBar.eStyleBorderType.None
            .Tag = "NOBORDER-SPACEMIN"
        End With
        Me.Controls.Add(PanelRow3)
        With lblCap
            .IndiceDescrizione = 54
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            PanelRow3.Controls.Add(lblCap)
        End With
        With txtCap
            .PosizioneRiga = lblCap.PosizioneRiga
            .PosizioneColonna = lblCap.PosizioneColonna + 1
            .DataField = "Cap"
            .Definisci_MaxLenght(10)
            PanelRow3.Controls.Add(txtCap)
        End With
        With lblCitta
            .IndiceDescrizione = 55
            .PosizioneRiga = lblCap.PosizioneRiga
            .PosizioneColonna = txtCap.PosizioneColonna + 1
            PanelRow3.Controls.Add(lblCitta)
        End With
        With txtCitta
            .PosizioneRiga = lblCitta.PosizioneRiga
            .PosizioneColonna = lblCitta.PosizioneColonna + 1
            .DataField = "Citta"
            .Definisci_MaxLenght(60)
            .Width = My.Computer.Screen.Bounds.Width * 0.35
            PanelRow3.Controls.Add(txtCitta)
        End With
        With lblProvincia
            .IndiceDescrizione = 56
            .PosizioneRiga = lblCap.PosizioneRiga
            .PosizioneColonna = txtCitta.PosizioneColonna + 1
            PanelRow3.Controls.Add(lblProvincia)
        End With
        With txtProvincia
            .PosizioneRiga = lblProvincia.PosizioneRiga
            .PosizioneColonna = lblProvincia.PosizioneColonna + 1
            .DataField = "Provincia"
            .Definisci_MaxLenght(5)
            PanelRow3.Controls.Add(txtProvincia)
        End With

        'Telefono
        With PanelRow4
            .PosizioneRiga = PanelRow3.PosizioneRiga + 1
            .Style.Border = DevComponents.DotNetBar.eStyleBorderType.None
            .Tag = "NOBORDER-SPACEMIN"
        End With
        Me.Controls.Add(PanelRow4)
        With lblTelefono
            .IndiceDescrizione = 57
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            PanelRow4.Controls.Add(lblTelefono)
        End With
        With txtTelefono
            .PosizioneRiga = lblTelefono.PosizioneRiga
            .PosizioneColonna = lblTelefono.PosizioneColonna + 1
            .DataField = "Telefono"
            .Definisci_MaxLenght(30)
            .Width = My.Computer.Screen.Bounds.Width * 0.2
            PanelRow4.Controls.Add(txtTelefono)
        End With
        With lblCellulare
            .IndiceDescrizione = 58
            .PosizioneRiga = lblTelefono.PosizioneRiga
            .PosizioneColonna = txtTelefono.PosizioneColonna + 1
            PanelRow4.Controls.Add(lblCellulare)
        End With
        With txtCellulare
            .PosizioneRiga = lblCellulare.PosizioneRiga
            .PosizioneColonna = lblCellulare.PosizioneColonna + 1
            .DataField = "Cellulare"
            .Definisci_MaxLenght(30)
            ' Same width as the phone box so the two numbers line up.
            .Width = txtTelefono.Width
            PanelRow4.Controls.Add(txtCellulare)
        End With
        With lblMail
            .IndiceDescrizione = 59
            .PosizioneRiga = lblTelefono.PosizioneRiga
            .PosizioneColonna = txtCellulare.PosizioneColonna + 1
            PanelRow4.Controls.Add(lblMail)
        End With
        With txtMail
            .PosizioneRiga = lblMail.PosizioneRiga
            .PosizioneColonna = lblMail.PosizioneColonna + 1
            .DataField = "Mail"
            .Definisci_MaxLenght(65)
            .Width = My.Computer.Screen.Bounds.Width * 0.3
            PanelRow4.Controls.Add(txtMail)
        End With

        'squadra
        With PanelRow5
            .PosizioneRiga = PanelRow4.PosizioneRiga + 1
            .Style.Border = DevComponents.DotNetBar.eStyleBorderType.None
            .Tag = "NOBORDER-SPACEMIN"
        End With
        Me.Controls.Add(PanelRow5)
        With lblSquadra
            .IndiceDescrizione = 900
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            PanelRow5.Controls.Add(lblSquadra)
        End With
        With cmbSquadra
            .PosizioneRiga = lblSquadra.PosizioneRiga
            .PosizioneColonna = lblSquadra.PosizioneColonna + 1
            .DataField = "Squadra"
            .Definisci_MaxLenght(50)
            .Width = My.Computer.Screen.Bounds.Width * 0.2
            ' Suggestions come from the combo's own items. Load fills them from the archive, and
            ' SALVA adds any new value; typing still allows text that is not in the list.
            .AutoCompleteSource = Windows.Forms.AutoCompleteSource.ListItems
            .AutoCompleteMode = Windows.Forms.AutoCompleteMode.SuggestAppend
            .Sorted = True
            PanelRow5.Controls.Add(cmbSquadra)
        End With

        'contratto
        With lblContrattoDescrizione
            .IndiceDescrizione = 760
            .PosizioneRiga = lblSquadra.PosizioneRiga
            .PosizioneColonna = cmbSquadra.PosizioneColonna + 1
            PanelRow5.Controls.Add(lblContrattoDescrizione)
        End With
        With cmbContrattoDescrizione
            .PosizioneRiga = lblContrattoDescrizione.PosizioneRiga
            .PosizioneColonna = lblContrattoDescrizione.PosizioneColonna + 1
            .DataField = "ContrattoDescrizione"
            .Definisci_MaxLenght(100)
            .Width = My.Computer.Screen.Bounds.Width * 0.25
            .AutoCompleteSource = Windows.Forms.AutoCompleteSource.ListItems
            .AutoCompleteMode = Windows.Forms.AutoCompleteMode.SuggestAppend
            .Sorted = True
            PanelRow5.Controls.Add(cmbContrattoDescrizione)
        End With
        With lblContrattoNote
            .IndiceDescrizione = 761
            .PosizioneRiga = lblContrattoDescrizione.PosizioneRiga
            .PosizioneColonna = cmbContrattoDescrizione.PosizioneColonna + 1
            PanelRow5.Controls.Add(lblContrattoNote)
        End With
        With txtContrattoNote
            .PosizioneRiga = lblContrattoNote.PosizioneRiga
            .PosizioneColonna = lblContrattoNote.PosizioneColonna + 1
            .DataField = "ContrattoNote"
            .Definisci_MaxLenght(100)
            .Width = My.Computer.Screen.Bounds.Width * 0.25
            PanelRow5.Controls.Add(txtContrattoNote)
        End With

        'DATE
        With lblDataNascita
            .IndiceDescrizione = 822
            ' The date row sits right under PanelRow5 and reuses txtCodice's column, so the first
            ' date aligns with the code field. The other date controls get no column and are
            ' placed by pixel in ConfiguraOggetti.
            .PosizioneRiga = PanelRow5.PosizioneRiga + 1
            .PosizioneColonna = 1
            Me.Controls.Add(lblDataNascita)
        End With
        With txtDataNascita
            .PosizioneRiga = lblDataNascita.PosizioneRiga
            .PosizioneColonna = txtCodice.PosizioneColonna
            .DataField = "DataNascita"
            Me.Controls.Add(txtDataNascita)
        End With

        'data assunzione e fine assunzione
        With lblDataAssunzione
            .IndiceDescrizione = 754
            .PosizioneRiga = lblDataNascita.PosizioneRiga
            Me.Controls.Add(lblDataAssunzione)
        End With
        With txtDataAssunzione
            .PosizioneRiga = lblDataAssunzione.PosizioneRiga
            .DataField = "DataAssunzione"
            Me.Controls.Add(txtDataAssunzione)
        End With

        With lblDataLicenziamento
            .IndiceDescrizione = 755
            .PosizioneRiga = lblDataAssunzione.PosizioneRiga
            Me.Controls.Add(lblDataLicenziamento)
        End With
        With txtDataLicenziamento
            .PosizioneRiga = lblDataLicenziamento.PosizioneRiga
            .DataField = "DataLicenziamento"
            Me.Controls.Add(txtDataLicenziamento)
        End With
        With lnkNoDataLicenziamento
            .PosizioneRiga = txtDataLicenziamento.PosizioneRiga
            .txtControlData = txtDataLicenziamento
            Me.Controls.Add(lnkNoDataLicenziamento)
        End With

        'TipoAssunzione
        With panelTipoAssunzione
            ' The hiring-type panel takes the row after the dates; the hours grid is placed on the
            ' row after it.
            .PosizioneRiga = txtDataNascita.PosizioneRiga + 1
            Me.Controls.Add(panelTipoAssunzione)
        End With
        With lblTipoAssunzione
            .IndiceDescrizione = 823
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            panelTipoAssunzione.Controls.Add(lblTipoAssunzione)
        End With
        With cmbTipoAssunzione
            .PosizioneRiga = lblTipoAssunzione.PosizioneRiga
            .PosizioneColonna = lblTipoAssunzione.PosizioneColonna + 1
            ' DropDownList limits the choice to the loaded hiring types, so once an item is
            ' selected SelectedValue is an ID from the list.
            .DropDownStyle = Windows.Forms.ComboBoxStyle.DropDownList
            .Width = 200 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            .DataField = "TipoAssunzione"
            panelTipoAssunzione.Controls.Add(cmbTipoAssunzione)
        End With
        With cmbTipoAssunzione
            'carica tipi assunzione
            .ValueMember = "ID"
            .DisplayMember = "Descrizione"
            ' ValueMember and DisplayMember are set before DataSource so that SelectedValue is the
            ' ID. Binding can already run cmbTipoAssunzione_SelectedIndexChanged, which was
            ' attached at the start of Load.
            .DataSource = GlobalGestione.LoadDipendentiTipiAssunzione()
        End With

        'Matricola, livello qualifica
        With lblMatricola
            .IndiceDescrizione = 828
            .PosizioneRiga = cmbTipoAssunzione.PosizioneRiga
            ' The hiring-type detail fields start hidden and get no column. ConfiguraOggetti
            ' chains their Left after the combo, and cmbTipoAssunzione_SelectedIndexChanged shows
            ' the group that fits the selected type.
            .Visible = False
            panelTipoAssunzione.Controls.Add(lblMatricola)
        End With
        With txtMatricola
            .PosizioneRiga = lblMatricola.PosizioneRiga
            .DataField = "Matricola"
            txtMatricola.Definisci_MaxLenght(5)
            .Visible = False
            panelTipoAssunzione.Controls.Add(txtMatricola)
        End With
        With lblLivello
            .IndiceDescrizione = 829
            .PosizioneRiga = lblMatricola.PosizioneRiga
            .Visible = False
            panelTipoAssunzione.Controls.Add(lblLivello)
        End With
        With txtLivello
            .PosizioneRiga = lblLivello.PosizioneRiga
            .DataField = "Livello"
            txtLivello.Definisci_MaxLenght(3)
            .Visible = False
            panelTipoAssunzione.Controls.Add(txtLivello)
        End With
        With lblQualifica
            .IndiceDescrizione = 830
            .PosizioneRiga = lblMatricola.PosizioneRiga
            .Visible = False
            panelTipoAssunzione.Controls.Add(lblQualifica)
        End With
        With cmbQualifica
            .PosizioneRiga = lblQualifica.PosizioneRiga
            .DataField = "Qualifica"
            .Definisci_MaxLenght(10)
            .Visible = False
            .AutoCompleteSource = Windows.Forms.AutoCompleteSource.ListItems
            .AutoCompleteMode = Windows.Forms.AutoCompleteMode.SuggestAppend
            .Sorted = True
            panelTipoAssunzione.Controls.Add(cmbQualifica)
        End With


        'Autorizzazione e committente subappalto
        With lblAutorizzazioneSubAppalto
            ' On the same row as the direct-hire fields. ConfiguraOggetti gives the subcontract
            ' and client fields lblMatricola's Left, since no hiring type shows two of these
            ' groups together.
            .IndiceDescrizione = 831
            .PosizioneRiga = cmbTipoAssunzione.PosizioneRiga
            .Visible = False
            panelTipoAssunzione.Controls.Add(lblAutorizzazioneSubAppalto)
        End With
        With txtAutorizzazioneSubAppalto
            .PosizioneRiga = lblAutorizzazioneSubAppalto.PosizioneRiga
            .DataField = "AutorizzazioneSubAppalto"
            txtAutorizzazioneSubAppalto.Definisci_MaxLenght(20)
            .Visible = False
            panelTipoAssunzione.Controls.Add(txtAutorizzazioneSubAppalto)
        End With
        With lblGeneralitaCommittente
            .IndiceDescrizione = 832
            .PosizioneRiga = cmbTipoAssunzione.PosizioneRiga
            .Visible = False
            panelTipoAssunzione.Controls.Add(lblGeneralitaCommittente)
        End With
        With txtGeneralitaCommittente
            .PosizioneRiga = lblGeneralitaCommittente.PosizioneRiga
            .DataField = "GeneralitaCommittente"
            txtGeneralitaCommittente.Definisci_MaxLenght(40)
            .Visible = False
            panelTipoAssunzione.Controls.Add(txtGeneralitaCommittente)
        End With


        '********************
        'Definisce gli Orari con residuo (le tipologie di ore possibili) configurate
        '********************
        GestioneOrariConfigurazione.ConfigurazioniSoftware = ConfigurazioniSoftware
        ' Full list of hour configurations, used by DefinizioneGrid to create columns. The same
        ' Load with True as second argument, further down, feeds the residual-hours dialog.
        OrariConfiguratiInArchivio = GestioneOrariConfigurazione.Load("", False, False, False, False)

        GestioneCostiRicavi.ConfigurazioniSoftware = ConfigurazioniSoftware

        'Definizione Grid OreStandard
        DefinizioneGrid()
        AggiornaGrid()


        'definisce posizione panel dinamicamente
        If DefinisciOrariStandard Then
            panelOrariAltro.PosizioneRiga = gridOreStandard.PosizioneRiga
        Else
            panelOrariAltro.PosizioneRiga = lblDataNascita.PosizioneRiga + 1
        End If
        panelOrariAltro.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Controls.Add(panelOrariAltro)

        OrariWithResiduo_ConfiguratiInArchivio = GestioneOrariConfigurazione.Load(String.Empty, True, False, False, False)

        'OreResidui
        btnOreResidui.PosizioneRiga = 1
        ' The residual-hours button sits on the panel's row 1 and the costs button on row 2. Both
        ' open dialogs whose results SALVA persists.
        panelOrariAltro.Controls.Add(btnOreResidui)
        With btnOreImporti
            .PosizioneRiga = btnOreResidui.PosizioneRiga + 1
            .Visible = True
            panelOrariAltro.Controls.Add(btnOreImporti)
        End With

        'foto
        Me.Controls.Add(panelFoto)
        With picFoto
            .Top = 0
            .Left = 0
            .SizeMode = Windows.Forms.PictureBoxSizeMode.Zoom
            panelFoto.Controls.Add(picFoto)
        End With
        ' Hidden field bound to the Foto column. It stores only a file name, and every photo load,
        ' save and enlargement joins it to PercorsoFilesFoto.
        With txtFoto
            .DataField = "Foto"
            .Enabled = False
            .Visible = False
            Me.Controls.Add(txtFoto)
        End With
        With btnFoto
            .IndiceDescrizione = 727
            Me.Controls.Add(btnFoto)
        End With
        With btnFotoIngrandisci
            .Height = 30 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            .Width = 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            .Image = ConfigurazioniSoftware.imlStandard.Images("TROVA")
            Me.Controls.Add(btnFotoIngrandisci)
        End With
        With btnNoFoto
            .IndiceDescrizione = 728
            Me.Controls.Add(btnNoFoto)
        End With
        With btnScan
            .Height = 30 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            .Width = 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            .Image = ConfigurazioniSoftware.imlStandard.Images("SCANNER")
            Me.Controls.Add(btnScan)
        End With

        'Note
        With lblNote
            .IndiceDescrizione = 61
            ' Notes go on the row after panelOrariAltro, whichever row that panel took.
            .PosizioneRiga = panelOrariAltro.PosizioneRiga + 1
            .PosizioneColonna = lblCodice.PosizioneColonna
            Me.Controls.Add(lblNote)
        End With
        With txtNote
            .PosizioneRiga = lblNote.PosizioneRiga
            .PosizioneColonna = txtCodice.PosizioneColonna
            .DataField = "Note"
            .Multiline = True
            .Definisci_MaxLenght(250)
            ' Five times the single-line height; ConfiguraOggetti then uses this height as the
            ' side of the square photo panel.
            .Height = txtNote.Height * 5
            .Width = My.Computer.Screen.Bounds.Width * 0.25
            Me.Controls.Add(txtNote)
        End With

        'combo di navigazione tra i dipendenti
        cmbDipendentiMuovi.Visible = False
        Me.Controls.Add(cmbDipendentiMuovi)

        With btnAnnulla
            .IndiceDescrizione = 9
            Me.Controls.Add(btnAnnulla)
        End With
        ' Layout runs only after every control is added, since ConfiguraOggetti positions controls
        ' from each other's Left, Width and Height.
        ConfiguraOggetti()

        ' Without an archive file the navigation combo stays unbound and the suggestion lists stay
        ' empty; the first SALVA binds the combo.
        If FunzioniFiles.File.TestaEsistenza(GestioneDipendenti.FileArchivio) Then
            cmbDipendentiMuovi.DisplayMember = "Codice"
            cmbDipendentiMuovi.ValueMember = "Codice"
            cmbDipendentiMuovi.DataSource = GestioneDipendenti.Load("")

            'carica contratti attivi predefiniti
            Dim lst = GestioneDipendenti.GetContrattiDescrizioni(False)
            For Each cont As String In lst
                cmbContrattoDescrizione.Items.Add(cont)
            Next

            'carica qualifiche predefinite
            Dim lst_QualificheDipendente = GestioneDipendenti.GetQualifiche(Configurazioni.ConnectionTypeClass.UnCheckSelect)
            For Each qual As String In lst_QualificheDipendente
                cmbQualifica.Items.Add(qual)
            Next qual

            'carica squadre predefinite
            Dim lst_Squadra = GestioneDipendenti.GetSquadre(False)
            For Each sq As String In lst_Squadra
                cmbSquadra.Items.Add(sq)
            Next sq

        End If
        Me.Visible = True
        ' With existing employees the form opens on the search dialog, and cancelling that dialog
        ' closes the form (see RicercaDipendente). With none, it starts a blank new record.
        If (GestioneDipendenti.dtArchivio.Rows.Count > 0) Then
            FunzioniToolbar("TROVA")
        Else
            FunzioniToolbar("NUOVO")
        End If

    End Sub
    ''' <summary>
    ''' Enter acts as Tab except in the multi-line notes box. Otherwise, outside the grids, the form
    ''' becomes dirty once the active control's text differs from objActiveControl.OldValue. The
    ''' comparison trims and ignores case, so "paris " against "Paris" does not count as a change.
    ''' </summary>
    Private Sub Dipendenti_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        If (Not Me.ActiveControl Is txtNote) AndAlso (e.KeyChar = ControlChars.Cr) Then
            System.Windows.Forms.SendKeys.Send(ControlChars.Tab)
        ElseIf Not bModifica _
                AndAlso (Not TypeOf Me.ActiveControl Is Configurazioni.MyDataGrid) _
                AndAlso (Configurazioni.MyObjDefinition.objActiveControl.Oggetto.Text.Trim.ToUpper <> Configurazioni.MyObjDefinition.objActiveControl.OldValue.Trim.ToUpper) Then
            bModifica = True
        End If
    End Sub
    ''' <summary>
    ''' Shortcut keys from Constants.Key route to the same FunzioniToolbar codes as the toolbar
    ''' buttons; the help topic name depends on the user's language.
    ''' </summary>
    Private Sub Dipendenti_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                ConfigurazioniSoftware.Help_Avvia("Anagrafica Dipendenti")
            Else
                ConfigurazioniSoftware.Help_Avvia("Employees File")
            End If
        ElseIf e.KeyCode = ConfigurazioniSoftware.Constants.Key.Nuovo Then
            FunzioniToolbar("NUOVO")
        ElseIf e.KeyCode = ConfigurazioniSoftware.Constants.Key.Salva Then
            FunzioniToolbar("SALVA")
        ElseIf e.KeyCode = ConfigurazioniSoftware.Constants.Key.Abbandona Then
            FunzioniToolbar("ABBANDONA")
        ElseIf e.KeyCode = ConfigurazioniSoftware.Constants.Key.Elimina Then
            FunzioniToolbar("ELIMINA")
        ElseIf e.KeyCode = ConfigurazioniSoftware.Constants.Key.Ricerca Then
            FunzioniToolbar("TROVA")
        End If
    End Sub
    ''' <summary>
    ''' Closing with unsaved changes asks first, and No cancels the close. Any other outcome
    ''' disposes the form here, which raises Disposed and releases the archive table.
    ''' </summary>
    Private Sub Dipendenti_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If bModifica AndAlso MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(107) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(108), ConfigurazioniSoftware.DescrizioniInLingua(109), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.No Then
            e.Cancel = True
        Else
            Me.Dispose()
        End If
    End Sub
    Private Sub Dipendenti_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        GestioneDipendenti.dtArchivio.Dispose()
    End Sub


    Private Sub btnAnnulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Pixel layout done after ConfigurazioneStandardOggetti, which runs first. In order it sets
    ''' the hours grid width, panelOrariAltro, tooltip shortcut hints, the date and hiring-type
    ''' chains, the photo block, the reminders grid, the cancel button and finally the form size.
    ''' Every offset is multiplied by the screen width or height factor. Each step reads positions
    ''' set by earlier steps, so the order must be kept.
    ''' </summary>
    Private Sub ConfiguraOggetti()
        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)
        Dim LarghezzaBtn, Larghezza As Integer

        If DefinisciOrariStandard Then
            gridOreStandard.Splits.Item(0).SplitSizeMode = C1.Win.C1TrueDBGrid.SizeModeEnum.NumberOfColumns
            gridOreStandard.Width = gridOreStandard.Width - 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

            ' More than one split means hour columns exist beside the day split. The extra width
            ' and double caption height leave room for the two-line captions set in
            ' DefinizioneGrid when several jobs are enabled.
            If gridOreStandard.Splits.Count > 1 Then
                gridOreStandard.Width += CInt(30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)

                For Each splitGrid As C1.Win.C1TrueDBGrid.Split In gridOreStandard.Splits
                    splitGrid.CaptionHeight *= 2
                Next
            End If

            ' Caps the grid at 70% of the screen width: on a 1920-pixel screen any width above
            ' 1344 becomes 1344.
            If gridOreStandard.Width > CInt(My.Computer.Screen.Bounds.Width * 0.7) Then gridOreStandard.Width = My.Computer.Screen.Bounds.Width * 0.7

            ' panelOrariAltro starts 10 scaled pixels right of the grid, so this must follow the
            ' width cap above.
            panelOrariAltro.Left = gridOreStandard.Left + gridOreStandard.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

            ' The residual button is widened 1.5 times beside the grid, or 2.5 times when the grid
            ' is absent, so a 100-pixel button becomes 150 or 250. btnOreImporti later copies this
            ' width.
            btnOreResidui.Width *= 1.5
        Else
            panelOrariAltro.Left = txtCodice.Left
            btnOreResidui.Width *= 2.5
        End If
        gridOreStandard.Visible = DefinisciOrariStandard

        ' Appends the shortcut key's enum name in parentheses to each tooltip. The text is
        ' extended, not replaced, so each call would extend it again; Load calls this once.
        With tlbBtnHelp
            .ToolTipText = .ToolTipText & " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"
        End With
        With tlbBtnNuovo
            .ToolTipText = .ToolTipText & " (" & ConfigurazioniSoftware.Constants.Key.Nuovo.ToString & ")"
        End With
        With tlbBtnSalva
            .ToolTipText = .ToolTipText & " (" & ConfigurazioniSoftware.Constants.Key.Salva.ToString & ")"
        End With
        With tlbBtnAbbandona
            .ToolTipText = .ToolTipText & " (" & ConfigurazioniSoftware.Constants.Key.Abbandona.ToString & ")"
        End With
        With tlbBtnElimina
            .ToolTipText = .ToolTipText & " (" & ConfigurazioniSoftware.Constants.Key.Elimina.ToString & ")"
        End With
        With tlbBtnTrova
            .ToolTipText = .ToolTipText & " (" & ConfigurazioniSoftware.Constants.Key.Ricerca.ToString & ")"
        End With

        'data assunzione e fine assunzione
        With lblDataAssunzione
            ' Dates are chained left to right with 20 scaled pixels before each label and box, and
            ' 5 before the no-date link. Each Left depends on the one before it.
            .Left = txtDataNascita.Left + txtDataNascita.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        End With
        With txtDataAssunzione
            .Left = lblDataAssunzione.Left + lblDataAssunzione.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        End With

        With lblDataLicenziamento
            .Left = txtDataAssunzione.Left + txtDataAssunzione.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        End With
        With txtDataLicenziamento
            .Left = lblDataLicenziamento.Left + lblDataLicenziamento.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        End With
        With lnkNoDataLicenziamento
            .Left = txtDataLicenziamento.Left + txtDataLicenziamento.Width + 5 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        End With

        panelTipoAssunzione.Left = lblCodice.Left
        With lblMatricola
            ' Inside the hiring-type panel the direct-hire fields follow the combo, with 10 scaled
            ' pixels before each label and 5 after it.
            .Left = cmbTipoAssunzione.Left + cmbTipoAssunzione.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        End With
        With txtMatricola
            .Left = lblMatricola.Left + lblMatricola.Width + 5 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        End With
        With lblLivello
            .Left = txtMatricola.Left + txtMatricola.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        End With
        With txtLivello
            .Left = lblLivello.Left + lblLivello.Width + 5 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        End With
        With lblQualifica
            .Left = txtLivello.Left + txtLivello.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        End With
        With cmbQualifica
            .Left = lblQualifica.Left + lblQualifica.Width + 5 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        End With


        ' The subcontract field takes lblMatricola's Left, and the client field does the same just
        ' below; only one of these groups is visible at a time.
        lblAutorizzazioneSubAppalto.Left = lblMatricola.Left
        txtAutorizzazioneSubAppalto.Left = lblAutorizzazioneSubAppalto.Left + lblAutorizzazioneSubAppalto.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

        lblGeneralitaCommittente.Left = lblMatricola.Left
        txtGeneralitaCommittente.Left = lblGeneralitaCommittente.Left + lblGeneralitaCommittente.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

        ' The panel is as wide as the rightmost edge of its three field groups, plus
        ' lblTipoAssunzione.Left as right margin. Groups ending at 900, 700 and 750 with a left of
        ' 10 give 910.
        With panelTipoAssunzione
            Larghezza = (cmbQualifica.Left + cmbQualifica.Width)
            Larghezza = Math.Max(Larghezza, (txtAutorizzazioneSubAppalto.Left + txtAutorizzazioneSubAppalto.Width))
            Larghezza = Math.Max(Larghezza, (txtGeneralitaCommittente.Left + txtGeneralitaCommittente.Width))

            .Width = Larghezza + lblTipoAssunzione.Left
        End With

        '****************************************************
        'ORE Residue
        '****************************************************
        btnOreResidui.Text = ConfigurazioniSoftware.DescrizioniInLingua.Item(762)
        btnOreImporti.Text = ConfigurazioniSoftware.DescrizioniInLingua.Item(763)
        btnOreImporti.Width = btnOreResidui.Width
        ' Equal margins on both sides of the buttons: with btnOreResidui at Left 8 and width 150,
        ' the panel is 166 wide.
        panelOrariAltro.Width = btnOreResidui.Left * 2 + btnOreResidui.Width

        'Foto e Appunti;
        LarghezzaBtn = PanelRow1.Left + PanelRow1.Width
        LarghezzaBtn = Math.Max(LarghezzaBtn, panelOrariAltro.Left + panelOrariAltro.Width)

        ' The photo panel is a square as tall as the notes box, top-aligned with it and 100 scaled
        ' pixels to its right; the picture box fills it.
        With panelFoto
            .Top = txtNote.Top
            .Left = txtNote.Left + txtNote.Width + 100 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

            .Height = txtNote.Height
            .Width = .Height

            picFoto.Height = panelFoto.Height
            picFoto.Width = panelFoto.Width
        End With
        ' btnFoto sits left of the photo and btnNoFoto right of it, both bottom-aligned with the
        ' panel. The scan and enlarge buttons sit at the panel's top, centered over them.
        With btnFoto
            .Left = panelFoto.Left - .Width - CInt(5 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
            btnNoFoto.Left = panelFoto.Left + panelFoto.Width + CInt(5 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)

            btnScan.Top = panelFoto.Top
            ' Centering uses CInt, which rounds halves to even. An 80-pixel btnFoto and a 30-pixel
            ' btnScan give an offset of 25, while an 81-pixel btnFoto gives 25.5, rounded to 26.
            btnScan.Left = .Left + CInt((btnFoto.Width - btnScan.Width) / 2)
            btnFotoIngrandisci.Top = btnScan.Top
            btnFotoIngrandisci.Left = btnNoFoto.Left + CInt((btnNoFoto.Width - btnFotoIngrandisci.Width) / 2)

            btnFoto.Top = panelFoto.Top + panelFoto.Height - btnFoto.Height
            btnNoFoto.Top = btnFoto.Top
        End With
        '***************************************************
        With gridScadenze
            ' The reminders grid shares the photo's top and starts 10 scaled pixels after
            ' btnNoFoto.
            .Top = panelFoto.Top
            .Left = btnNoFoto.Left + btnNoFoto.Width + CInt(10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        End With
        ' The cancel button's right edge matches the rightmost of the address rows, the photo
        ' block and the reminders grid. The form then adds a 20-pixel right margin and 45 pixels
        ' below the button, both scaled.
        LarghezzaBtn = PanelRow1.Left + PanelRow1.Width
        LarghezzaBtn = Math.Max(LarghezzaBtn, PanelRow2.Left + PanelRow2.Width)
        LarghezzaBtn = Math.Max(LarghezzaBtn, PanelRow3.Left + PanelRow3.Width)
        LarghezzaBtn = Math.Max(LarghezzaBtn, PanelRow4.Left + PanelRow4.Width)
        LarghezzaBtn = Math.Max(LarghezzaBtn, PanelRow5.Left + PanelRow5.Width)
        LarghezzaBtn = Math.Max(LarghezzaBtn, btnNoFoto.Left + btnNoFoto.Width)
        LarghezzaBtn = Math.Max(LarghezzaBtn, gridScadenze.Left + gridScadenze.Width)
        btnAnnulla.Top = txtNote.Top + txtNote.Height + 20 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
        btnAnnulla.Left = LarghezzaBtn - btnAnnulla.Width
        Me.Width = btnAnnulla.Left + btnAnnulla.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        Me.Height = btnAnnulla.Top + btnAnnulla.Height + 45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo

        ' Optional background image, loaded only when the configured path is non-empty and the
        ' file exists.
        If ConfigurazioniSoftware.CurrentOptions.FileSfondo.Length > 0 Then
            If FunzioniFiles.File.TestaEsistenza(ConfigurazioniSoftware.CurrentOptions.FileSfondo) Then
                Me.BackgroundImage = System.Drawing.Image.FromFile(ConfigurazioniSoftware.CurrentOptions.FileSfondo)
            End If
        End If
        ' Moves the toolbar's tooltip element to the form's right edge, which is only known once
        ' the form width is set.
        tlbStandard.ToolTip.Left = Me.Width - tlbStandard.ToolTip.Width
        tlbStandard.ToolTip.Height = tlbStandard.Height

        Me.CenterToScreen()
    End Sub

    ''' <summary>
    ''' Builds the schemas and columns of both grids; Load calls it once. For each enabled job, or a
    ''' code-0 placeholder when none is enabled, it scans the hour configurations that have a
    ''' default and no per-day definition. Each one that applies gets an Ore/Minuti column pair in
    ''' dtGiorni and in the grid, in its own horizontal split. A second call would re-add dtGiorni
    ''' columns, which DataTable rejects by name.
    ''' </summary>
    Private Sub DefinizioneGrid()

        'Colonne ore
        Dim strFieldNameOre, strFieldNameMinuti As String
        With dtGiorni.Columns
            .Add("Giorno", GetType(Integer))
            .Add("GiornoDescrizione", GetType(String))
        End With

        ' Reset here so that it ends True only if the loops below add at least one column pair.
        DefinisciOrariStandard = False

        Dim Inizio As Integer = 0
        Dim Larghezza As Integer = 40
        Dim Range_CollGrid_Ore As New List(Of Configurazioni.MyDataGridNumericColumn)
        Dim Range_CollGrid_Minuti As New List(Of Configurazioni.MyDataGridNumericColumn)

        gridOreStandard.Visible = False

        With gridOreStandard_colGiorno
            .DataField = "GiornoDescrizione"
            .Locked = True
        End With

        ' Jobs loaded with today's date; each job's OrariValidi list decides which hour
        ' configurations get columns for it.
        Dim collCommesse_Enabled As List(Of Configurazioni.CommessaClass) = GestioneCommesse.Load(String.Empty, True, False, Now.Date, False)

        gridOreStandard.HScrollBar.Style = C1.Win.C1TrueDBGrid.ScrollBarStyleEnum.None

        ' With no enabled job, a placeholder with Codice 0 stands for the general data, so every
        ' eligible hour configuration still gets one column pair.
        If collCommesse_Enabled.Count = 0 Then collCommesse_Enabled.Add(New Configurazioni.CommessaClass() With {.Codice = 0})

        For Each commessa As Configurazioni.CommessaClass In collCommesse_Enabled

            For Each ConfigOre In OrariConfiguratiInArchivio

                If ConfigOre.HasDefault AndAlso (Not ConfigOre.HasGiorniDefinition) Then

                    Dim CommessaHasOreConfigurate As Boolean = False

                    ' Code 0 accepts every configuration. A real job needs the configuration's
                    ' code in its OrariValidi, and a job whose OrariValidi is Nothing gets no
                    ' columns.
                    If commessa.Codice = 0 Then
                        'dati generali 
                        CommessaHasOreConfigurate = True

                    ElseIf Not commessa.OrariValidi Is Nothing Then

                        For Each item As Integer In commessa.OrariValidi
                            If item = ConfigOre.Codice Then
                                CommessaHasOreConfigurate = True
                                Exit For
                            End If
                        Next


                    End If

                    If CommessaHasOreConfigurate Then

                        DefinisciOrariStandard = True

                        With dtGiorni.Columns
                            ' Column names carry both keys: job 12 and configuration 3 give
                            ' Ore_12_3 and Minuti_12_3. AggiornaGrid builds the same names to fill
                            ' values, and SALVA splits on "_" to read the job (index 1) and the
                            ' configuration (index 2) back.
                            strFieldNameOre = "Ore_" & commessa.Codice.ToString.TrimEnd() & "_" & ConfigOre.Codice.ToString.TrimEnd()
                            strFieldNameMinuti = "Minuti_" & commessa.Codice.ToString.TrimEnd() & "_" & ConfigOre.Codice.ToString.TrimEnd()
                            .Add(strFieldNameOre, GetType(Integer))
                            .Add(strFieldNameMinuti, GetType(Integer))
                        End With

                        'Colonne ore
                        Dim colOre As New Configurazioni.MyDataGridNumericColumn
                        With colOre
                            .IndiceDescrizione = 701
                            .DataField = strFieldNameOre
                            ' Hours are bounded through Definisci_Limiti with 24 and minutes with
                            ' 59, the same call that gives txtCodice its upper bound.
                            .Definisci_Limiti(24, 0, 0)
                            .Width = Larghezza * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
                            ' Inizio + 1 is the index of the split inserted just below, after
                            ' Inizio is incremented. The first pair goes in split 1, since split 0
                            ' holds the day column.
                            .Split = Inizio + 1
                        End With
                        Range_CollGrid_Ore.Add(colOre)

                        Dim colMinuti As New Configurazioni.MyDataGridNumericColumn
                        With colMinuti
                            .IndiceDescrizione = 702
                            .DataField = strFieldNameMinuti
                            .Definisci_Limiti(59, 0, 0)
                            .Width = Larghezza * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
                            .Split = Inizio + 1
                        End With
                        ' Minute columns are kept in a separate list. After the loop all hour
                        ' columns are added to the grid first, then all minute columns, each
                        ' setting the scroll bar of the split it names.
                        Range_CollGrid_Minuti.Add(colMinuti)

                        Inizio += 1
                        With gridOreStandard
                            .InsertHorizontalSplit(Inizio)
                            .Splits.Item(Inizio).CaptionStyle.HorizontalAlignment = C1.Win.C1TrueDBGrid.AlignHorzEnum.Center
                            ' With several jobs the caption names the job and the hour type on two
                            ' lines; with a single job, or the placeholder, only the hour type.
                            If collCommesse_Enabled.Count > 1 Then
                                .Splits.Item(Inizio).Caption = commessa.Descrizione & Environment.NewLine & ConfigOre.Descrizione
                            Else
                                .Splits.Item(Inizio).Caption = ConfigOre.Descrizione
                            End If
                        End With
                    End If

                End If

            Next
        Next

        gridOreStandard.Splits.Item(0).Caption = ConfigurazioniSoftware.DescrizioniInLingua(69)

        With gridOreStandard
            ' Adding rows is off, so the grid's rows are exactly the day rows AggiornaGrid puts in
            ' dtGiorni.
            .AllowAddNew = False
            .AllowColMove = False
            .AllowColSelect = False
            ' MaxRow is sized from the day count plus 2, so 7 days give 9; the vertical scroll bar
            ' is removed.
            .MaxRow = ConfigurazioniSoftware.collGiorni.Count + 2
            .VScrollBar.Style = C1.Win.C1TrueDBGrid.ScrollBarStyleEnum.None

            .PosizioneRiga = panelTipoAssunzione.PosizioneRiga + 1
            .PosizioneColonna = lblCodice.PosizioneColonna

            .Splits.Item(0).CaptionStyle.HorizontalAlignment = C1.Win.C1TrueDBGrid.AlignHorzEnum.Center
            .Columns.Add(gridOreStandard_colGiorno)


            For Each col_Ore As Configurazioni.MyDataGridNumericColumn In Range_CollGrid_Ore
                .Columns.Add(col_Ore)
                .Splits(col_Ore.Split).HScrollBar.Style = gridOreStandard.HScrollBar.Style
            Next

            For Each col_Minuti As Configurazioni.MyDataGridNumericColumn In Range_CollGrid_Minuti
                .Columns.Add(col_Minuti)
                .Splits(col_Minuti.Split).HScrollBar.Style = gridOreStandard.HScrollBar.Style
            Next
        End With

        Me.Controls.Add(gridOreStandard)
        ' Shown here in any case; ConfiguraOggetti then sets Visible to DefinisciOrariStandard,
        ' which hides a grid that has only the day column.
        gridOreStandard.Visible = True

        '*****************************
        'GRID SCADENZE
        '*****************************
        With dtScadenze.Columns
            .Add("ID", GetType(Integer))
            .Add("DataSegnalazioneOld", GetType(Date))
            .Add("DataSegnalazione", GetType(Date))
            .Add("Nota", GetType(String))
            .Add("DaSegnalare", GetType(Boolean))
            .Add("Elimina", GetType(Boolean))
        End With
        With gridScadenze_colData
            .IndiceDescrizione = 738
            .DataField = "DataSegnalazione"
            .NumberFormat = "Short Date"
            .EnableDateTimeEditor = True
            .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.Sinistra
            .Width = My.Computer.Screen.Bounds.Width * 0.1
        End With
        With gridScadenze_colNote
            .IndiceDescrizione = 739
            .DataField = "Nota"
            .MaxLength = 200
            .Width = My.Computer.Screen.Bounds.Width * 0.13
        End With
        ' Check-box display for DaSegnalare: the string "True" shows the ON image, "False" the OFF
        ' image, and "Null" (VariantType.Null's name) shows nothing.
        Dim viNull, viOn, viOff As C1.Win.C1TrueDBGrid.ValueItem
        viNull = New C1.Win.C1TrueDBGrid.ValueItem
        viOn = New C1.Win.C1TrueDBGrid.ValueItem
        viOff = New C1.Win.C1TrueDBGrid.ValueItem
        viNull.Value = VariantType.Null.ToString
        viNull.DisplayValue = Nothing
        viOn.Value = True.ToString
        viOn.DisplayValue = ConfigurazioniSoftware.imlCheck.Images.Item("ON")
        viOff.Value = False.ToString
        viOff.DisplayValue = ConfigurazioniSoftware.imlCheck.Images.Item("OFF")
        With gridScadenze_colDaSegnalare
            .IndiceDescrizione = 740
            .DataField = "DaSegnalare"
            .Width = 80 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            .ValueItems.Values.Add(viNull)
            .ValueItems.Values.Add(viOn)
            .ValueItems.Values.Add(viOff)
        End With
        ' Hidden flag column; it backs the "NOT Elimina" filter of the view the grid is bound to.
        With gridScadenze_colElimina
            .DataField = "Elimina"
            .Visibile = False
        End With
        With gridScadenze
            ' MaxRow is given 6. The grid's own delete is off, so rows go only through the
            ' delete-button column, while new rows can still be typed in.
            .MaxRow = 6
            .AllowDelete = False
            .AllowAddNew = True
            .Columns.Add(gridScadenze_colData)
            .Columns.Add(gridScadenze_colNote)
            .Columns.Add(gridScadenze_colDaSegnalare)
            .Columns.Add(gridScadenze_colDeleteRow)
            .Columns.Add(gridScadenze_colElimina)
            ' The delete button is always drawn, using the toolbar's ELIMINA image.
            .Splits.Item(0).DisplayColumns.Item(gridScadenze_colDeleteRow).ButtonAlways = True
            .Splits.Item(0).DisplayColumns.Item(gridScadenze_colDeleteRow).Style.ForegroundImage = ConfigurazioniSoftware.imlStandard.Images("ELIMINA")
        End With
        Me.Controls.Add(gridScadenze)

    End Sub

    ''' <summary>
    ''' Reloads the per-employee grids for whatever code txtCodice holds. It always resets the
    ''' dismissal-date display, the day rows, the cost rows and the reminders. With a code it also
    ''' loads stored costs, residual hours and reminders and, when hour columns exist, standard
    ''' hours. Called at load, after each save, and after every reload of the form fields.
    ''' </summary>
    Private Sub AggiornaGrid()
        Dim rowGrid As DataRow
        Dim rowGiorno As DataRow
        ' A dismissal date equal to the hire date means "no dismissal", and the picker then shows
        ' NoDataValue through a custom format. SALVA writes the same convention back, copying the
        ' hire date when the box shows NoDataValue.
        If txtDataLicenziamento.Value <> txtDataAssunzione.Value Then
            txtDataLicenziamento.Format = DateTimePickerFormat.Short
        Else
            txtDataLicenziamento.Text = String.Empty
            txtDataLicenziamento.Format = DateTimePickerFormat.Custom
            txtDataLicenziamento.CustomFormat = txtDataLicenziamento.NoDataValue
        End If

        dtGiorni.Rows.Clear()

        ' Day rows are rebuilt from collGiorni each time, so previous hours vanish. Giorno
        ' receives what Stringa_Destra returns for the key with length 1; it goes into an Integer
        ' column, so that text must be numeric.
        For Each kvp As KeyValuePair(Of String, String) In ConfigurazioniSoftware.collGiorni
            With dtGiorni.Rows.Add
                .Item("Giorno") = FunzioniStringhe.Stringa_Destra(kvp.Key, 1)
                .Item("GiornoDescrizione") = kvp.Value
            End With
        Next
        ' Rebinding makes the grid show the fresh rows even when no standard hours are loaded
        ' below.
        gridOreStandard.SetDataBinding(dtGiorni, String.Empty, True)


        'Grid CostiRicavi
        dtCostiRicavi.Rows.Clear()
        ' Columns are created only while the table has none: one Double Costo_ and Ricavo_ pair
        ' per hour configuration code, so code 3 gives Costo_3 and Ricavo_3. Later calls only
        ' clear the rows.
        If dtCostiRicavi.Columns.Count = 0 Then
            'popola i campi da associare alla grid
            With dtCostiRicavi.Columns
                .Add("ID", GetType(Integer))
                .Add("DataDa", GetType(Date))
                .Add("CommessaID", GetType(Integer))
                .Add("Commessa", GetType(String))
                .Add("Elimina", GetType(Boolean))

                For Each ConfigOre In GestioneOrariConfigurazione.Load("", False, False, False, False)
                    .Add("Costo_" & ConfigOre.Codice.ToString.Trim, GetType(Double))
                    .Add("Ricavo_" & ConfigOre.Codice.ToString.Trim, GetType(Double))
                Next ConfigOre
            End With
        End If

        dtScadenze.Rows.Clear()

        ' The Integer length is used as a Boolean, so any non-blank code counts; a blank code
        ' leaves the cost and reminder tables empty.
        If txtCodice.Text.Trim.Length Then
            Dim DipendenteCodice As Integer = Integer.Parse(txtCodice.Text)

            Dim HasRowMain As Boolean = False

            ' Each stored item carries one hour code, and items with the same ID and DataDa are
            ' merged into one row. The last row used is checked first, then all rows are searched,
            ' otherwise a new row is added. Items (ID 5, 1 Jan, hour 1, cost 10) and (ID 5, 1 Jan,
            ' hour 2, cost 12) give one row with Costo_1 = 10 and Costo_2 = 12.
            For Each costoRicavo As Configurazioni.CostoRicavoClass In GestioneCostiRicavi.GetCostiRicavi_ForDipendente(DipendenteCodice, Nothing)

                If HasRowMain AndAlso (costoRicavo.DataDa = CDate(rowGrid.Item("DataDa"))) AndAlso (costoRicavo.ID = CInt(rowGrid.Item("ID"))) Then
                    'riga già selezionata
                Else
                    HasRowMain = False
                    For Each row As DataRow In dtCostiRicavi.Rows
                        If (costoRicavo.DataDa = CDate(row.Item("DataDa"))) AndAlso (costoRicavo.ID = CInt(row.Item("ID"))) Then
                            rowGrid = row
                            HasRowMain = True
                            Exit For
                        End If
                    Next
                End If

                If Not HasRowMain Then
                    rowGrid = dtCostiRicavi.Rows.Add

                    rowGrid.Item("ID") = costoRicavo.ID
                    rowGrid.Item("DataDa") = costoRicavo.DataDa
                    rowGrid.Item("CommessaID") = costoRicavo.CommessaID
                    ' A CommessaID above 0 shows the job's description; 0 or less shows a
                    ' localized general label.
                    If costoRicavo.CommessaID > 0 Then
                        rowGrid.Item("Commessa") = GestioneCommesse.GetCommessa_ByCodice(costoRicavo.CommessaID).Descrizione
                    Else
                        rowGrid.Item("Commessa") = ConfigurazioniSoftware.DescrizioniInLingua(848)
                    End If

                    rowGrid.Item("Elimina") = False

                    HasRowMain = True

                End If

                'aggiorna costi x OrarioID
                If dtCostiRicavi.Columns.Contains("Costo_" & costoRicavo.OrarioID.ToString.Trim) Then

                    ' Hour codes that have no column fail the Contains check and are skipped
                    ' instead of being added.
                    rowGrid.Item("Costo_" & costoRicavo.OrarioID.ToString.Trim) = costoRicavo.Costo
                    rowGrid.Item("Ricavo_" & costoRicavo.OrarioID.ToString.Trim) = costoRicavo.Ricavo
                End If

            Next costoRicavo

            '*************************
            'Orari standard
            '*************************
            If DefinisciOrariStandard Then



                ' The grid is hidden while dtGiorni is filled and rebound afterwards.
                gridOreStandard.Visible = False
                Dim giorno As Integer = -1
                ' Entries for the same day reuse the cached day row, and a change of Giorno starts
                ' a new search through dtGiorni. The loop therefore also works when entries are
                ' not sorted by day, only with more searches.
                For Each row As Configurazioni.OrarioStandardClass In GestioneDipendenti.LoadOreStandard(DipendenteCodice, 0)
                    If giorno <> row.Giorno Then
                        giorno = row.Giorno
                        For Each riga_datatable As DataRow In dtGiorni.Rows
                            If DirectCast(riga_datatable("Giorno"), Integer) = giorno Then
                                rowGiorno = riga_datatable
                                Exit For
                            End If
                        Next
                    End If

                    ' Values for job/hour pairs without a column, such as a job not enabled today,
                    ' are ignored.
                    If dtGiorni.Columns.Contains("Ore_" & row.CommessaCodice.ToString.TrimEnd() & "_" & row.CodiceOrario.ToString.TrimEnd()) Then
                        rowGiorno.Item("Ore_" & row.CommessaCodice.ToString.TrimEnd() & "_" & row.CodiceOrario.ToString.TrimEnd()) = row.Ore
                    End If

                    If dtGiorni.Columns.Contains("Minuti_" & row.CommessaCodice.ToString.TrimEnd() & "_" & row.CodiceOrario.ToString.TrimEnd()) Then
                        rowGiorno.Item("Minuti_" & row.CommessaCodice.ToString.TrimEnd() & "_" & row.CodiceOrario.ToString.TrimEnd()) = row.Minuti
                    End If

                Next row
                gridOreStandard.SetDataBinding(dtGiorni, String.Empty, True)
                gridOreStandard.Visible = True
            End If

            '****************************
            'Orari Residuo
            '****************************
            OrariResiduiList = GestioneDipendenti.LoadOrariResidui(DipendenteCodice)

            '****************************
            'Scadenze/Appunti
            '****************************


            For Each Appunto As Configurazioni.AppuntoClass In GestioneAppunti.LoadForDipendente(DipendenteCodice)
                ' Each stored reminder gets a row whose DataSegnalazioneOld keeps the loaded
                ' date, so a changed date can still be matched to the stored record on save.
                rowGrid = dtScadenze.Rows.Add

                rowGrid.Item("ID") = Appunto.ID
                rowGrid.Item("DataSegnalazioneOld") = Appunto.DataSegnalazione
                rowGrid.Item("DataSegnalazione") = Appunto.DataSegnalazione
                rowGrid.Item("Nota") = Appunto.Nota
                rowGrid.Item("DaSegnalare") = Appunto.DaSegnalare
                rowGrid.Item("Elimina") = False

            Next Appunto

            ' The view shows only current rows whose Elimina is False; rows typed into the
            ' grid reach dtScadenze through it.
            Dim dtView As DataView = New DataView(dtScadenze, "NOT Elimina", String.Empty, DataViewRowState.CurrentRows)
            gridScadenze.SetDataBinding(dtView, String.Empty, True)


        End If
    End Sub


    ''' <summary>
    ''' A row typed into the grid has DBNull in Elimina until this runs; its first edit sets it as
    ''' not deleted and to be signalled.
    ''' </summary>
    Private Sub gridScadenze_BeforeColUpdate(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.BeforeColUpdateEventArgs)
        'se l'utente modifica la data (che è la column primaria inizializzata) allora setta alla riga gli altri campi con i valori di default
        If gridScadenze_colElimina.Value Is System.DBNull.Value Then
            gridScadenze_colDaSegnalare.Value = True
            gridScadenze_colElimina.Value = False
        End If
    End Sub
    ''' <summary>
    ''' Delete-button click on the reminders grid. The row is highlighted while the question is
    ''' shown, the Elimina flag is set only on Yes, and UpdateData commits the row. bModifica is
    ''' set after any click on a non-empty grid, confirmed or not.
    ''' </summary>
    Private Sub gridScadenze_ButtonClick(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs)
        If e.Column.DataColumn Is gridScadenze_colDeleteRow Then
            With gridScadenze
                If .RowCount > 0 Then
                    Dim marqueeOld As C1.Win.C1TrueDBGrid.MarqueeEnum = .MarqueeStyle
                    .MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow

                    If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.EliminaRigaGrid), String.Empty, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                        gridScadenze_colElimina.Value = True
                    End If
                    .MarqueeStyle = marqueeOld

                    .UpdateData()
                    bModifica = True
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Shows the detail fields for the selected type ID. 0 shows matricola, level and
    ''' qualification, 1 the subcontract authorization, 2 only the matricola, and 3 the client
    ''' details. Any other ID leaves them all hidden; with no selection nothing changes.
    ''' </summary>
    Private Sub cmbTipoAssunzione_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)

        'rende visibili a seconda tipo assunzione
        If cmbTipoAssunzione.SelectedValue Is Nothing Then Exit Sub

        lblMatricola.Visible = False
        txtMatricola.Visible = False
        lblLivello.Visible = False
        txtLivello.Visible = False
        lblQualifica.Visible = False
        cmbQualifica.Visible = False

        lblAutorizzazioneSubAppalto.Visible = False
        txtAutorizzazioneSubAppalto.Visible = False
        lblGeneralitaCommittente.Visible = False
        txtGeneralitaCommittente.Visible = False

        ' DirectCast needs the ID values to be boxed Integers; any other type raises
        ' InvalidCastException instead of being converted.
        Select Case DirectCast(cmbTipoAssunzione.SelectedValue, Integer)
            Case 0
                'assunzione diretta
                lblMatricola.Visible = True
                txtMatricola.Visible = True
                lblLivello.Visible = True
                txtLivello.Visible = True
                lblQualifica.Visible = True
                cmbQualifica.Visible = True

            Case 1
                'subappalto
                lblAutorizzazioneSubAppalto.Visible = True
                txtAutorizzazioneSubAppalto.Visible = True

            Case 2
                lblMatricola.Visible = True
                txtMatricola.Visible = True

            Case 3
                lblGeneralitaCommittente.Visible = True
                txtGeneralitaCommittente.Visible = True

        End Select

    End Sub

    ''' <summary>
    ''' Scanner dialog, shown while this form is hidden. The suggested file name comes from surname
    ''' and name through GetValidName. When an image is chosen it is displayed, its name plus ".jpg"
    ''' goes into txtFoto, and the image is written into PercorsoFilesFoto under that name.
    ''' </summary>
    Private Sub btnScan_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnScan.Click
        With New Scanner.Scan
            Me.Visible = False
            .ConfigurazioniSoftware = ConfigurazioniSoftware
            .TextForm = ConfigurazioniSoftware.DescrizioniInLingua(821) & " (" & ConfigurazioniSoftware.DescrizioniInLingua(1) & " " & ConfigurazioniSoftware.Constants.Application.Versione & ")"
            .TextSource = ConfigurazioniSoftware.DescrizioniInLingua(819)
            .TextScan = ConfigurazioniSoftware.DescrizioniInLingua(820)
            .FileName = FunzioniFiles.File.GetValidName(txtCognome.Text & "-" & txtNome.Text)

            .ShowDialog()

            If .bSeleziona Then
                If picFoto.Image IsNot Nothing Then picFoto.Image.Dispose()
                picFoto.Image = .ScannedImage
                txtFoto.Text = FunzioniFiles.File.GetValidName(.FileName) & ".jpg"
                .ScannedImage.Save(ConfigurazioniSoftware.PercorsoFilesFoto & txtFoto.Text)
                bModifica = True
            End If
            Me.Visible = True
            .Dispose()
        End With
    End Sub

    ''' <summary>
    ''' Picks a photo file. The dialog opens on the photo folder with the current file preselected,
    ''' or on the root of that folder's drive when no photo is stored. Image.FromFile serves as a
    ''' check: any file it cannot load lands in the Catch and shows a localized error.
    ''' </summary>
    Private Sub btnFoto_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnFoto.Click
        Dim FinestraModale As New OpenFileDialog
        With FinestraModale
            .Title = ConfigurazioniSoftware.DescrizioniInLingua(729)

            If txtFoto.Text.Trim.Length > 0 Then
                .InitialDirectory = ConfigurazioniSoftware.PercorsoFilesFoto
                .FileName = txtFoto.Text.Trim
            Else
                .InitialDirectory = System.IO.Path.GetPathRoot(ConfigurazioniSoftware.PercorsoFilesFoto)
                .FileName = String.Empty
            End If
            If .ShowDialog() = DialogResult.OK Then
                ' The name length is used as a Boolean, so an empty selection does nothing.
                If (.FileName.Length) Then
                    Try
                        Image.FromFile(.FileName).Dispose()

                        Dim FileName As String = System.IO.Path.GetFileName(.FileName)
                        ' The file is copied into the photo folder only when no file of that name
                        ' is there. Otherwise the folder's own file is displayed and referenced:
                        ' choosing C:\img\a.jpg when the folder already holds a.jpg shows the
                        ' folder's a.jpg.
                        If Not FunzioniFiles.File.TestaEsistenza(ConfigurazioniSoftware.PercorsoFilesFoto & FileName) Then System.IO.File.Copy(.FileName, ConfigurazioniSoftware.PercorsoFilesFoto & FileName)

                        txtFoto.Text = FileName
                        Dim Precedente As Image = picFoto.Image
                        picFoto.Image = System.Drawing.Image.FromFile(ConfigurazioniSoftware.PercorsoFilesFoto & FileName)
                        If Precedente IsNot Nothing Then Precedente.Dispose()
                        bModifica = True
                    Catch ex As Exception
                        MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(150), ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End Try
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Opens the enlargement viewer on PercorsoFilesFoto plus txtFoto; does nothing when no photo
    ''' name is stored.
    ''' </summary>
    Private Sub btnFotoIngrandisci_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnFotoIngrandisci.Click
        If txtFoto.Text.Trim.Length = 0 Then Exit Sub

        With dllVisualizzaFoto
            .ConfigurazioniSoftware = ConfigurazioniSoftware
            .TextForm = ConfigurazioniSoftware.DescrizioniInLingua(730) & " (" & ConfigurazioniSoftware.DescrizioniInLingua(1) & " " & ConfigurazioniSoftware.Constants.Application.Versione & ")"
            .TextAnnulla = ConfigurazioniSoftware.DescrizioniInLingua(9)
            .PercorsoFoto = ConfigurazioniSoftware.PercorsoFilesFoto & txtFoto.Text
            .ShowDialog()
        End With
    End Sub

    ''' <summary>
    ''' Clears the displayed picture and releases its image, and with it the file it was read from.
    ''' </summary>
    Private Sub TogliFotoMostrata()
        If picFoto.Image IsNot Nothing Then picFoto.Image.Dispose()
        picFoto.Image = Nothing
    End Sub

    ''' <summary>
    ''' Clears the displayed picture and the stored file name, so that SALVA saves no photo.
    ''' </summary>
    Private Sub btnNoFoto_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnNoFoto.Click
        TogliFotoMostrata()
        txtFoto.Text = String.Empty
        bModifica = True
    End Sub

    ''' <summary>
    ''' Any change of the dismissal date switches the picker back to the short date format, ending
    ''' the NoDataValue display set by AggiornaGrid and SALVA.
    ''' </summary>
    Private Sub txtDate_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        CType(sender, Configurazioni.MyDateBox).Format = DateTimePickerFormat.Short
    End Sub

    ''' <summary>
    ''' Routes clicks by Tag. Most codes go to FunzioniToolbar; VIDEO/STAMPA and WORD are handled
    ''' here, and HELP opens the help topic for the user's language.
    ''' </summary>
    Private Sub tlbStandard_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs)
        Select Case e.Button.Tag.ToString
            Case "NUOVO"
                FunzioniToolbar("NUOVO")
            Case "SALVA"
                FunzioniToolbar("SALVA")
            Case "ABBANDONA"
                FunzioniToolbar("ABBANDONA")
            Case "ELIMINA"
                FunzioniToolbar("ELIMINA")
            Case "PRIMO"
                FunzioniToolbar("PRIMO")
            Case "PRECEDENTE"
                FunzioniToolbar("PRECEDENTE")
            Case "SUCCESSIVO"
                FunzioniToolbar("SUCCESSIVO")
            Case "ULTIMO"
                FunzioniToolbar("ULTIMO")
            Case "TROVA"
                FunzioniToolbar("TROVA")
            Case "VIDEO", _
                    "STAMPA"
                ' Printing covers every row of dtArchivio, not only the employee on screen.
                ' Pending edits are not saved first: after confirmation they are discarded by
                ' refilling from RowDipendente, or cleared for a new record.
                If FunzioniFiles.File.TestaEsistenza(GestioneDipendenti.FileArchivio) Then
                    Me.Cursor = Cursors.WaitCursor
                    If bModifica Then
                        If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(107) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(108), ConfigurazioniSoftware.DescrizioniInLingua.Item(109), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.No Then
                            Me.Cursor = Cursors.Default
                            Exit Sub
                        End If
                        If (txtCodice.Text.Length) Then
                            ConfigurazioniSoftware.AzzeraForm(Me)
                            ConfigurazioniSoftware.RiempiForm(Me, RowDipendente)
                        Else
                            ConfigurazioniSoftware.AzzeraForm(Me)
                            txtCodice.Text = String.Empty
                            AggiornaGrid()
                        End If
                        bModifica = False
                    End If

                    Dim dtStampa As New DataTable
                    Dim rowFoglio As DataRow

                    ' tabella dettagli dipendente
                    Dim lstCampiReport_Foglio As New List(Of Reports.clsCampoReport)
                    ' Report layout: a label-only heading, the photo as an image field, then each
                    ' archive field with its localized label index.
                    Dim dc_LabelAndValue As Reports.clsCampoReport

                    'dati Anagrafici
                    dc_LabelAndValue = New Reports.clsCampoReport()
                    dc_LabelAndValue.Tipo = Reports.TipoCampoReport.Tipo_Label
                    dc_LabelAndValue.LabelIndex = 316
                    lstCampiReport_Foglio.Add(dc_LabelAndValue)
                    dc_LabelAndValue = New Reports.clsCampoReport()
                    dc_LabelAndValue.DataField = "Foto"
                    dc_LabelAndValue.Tipo = Reports.TipoCampoReport.Tipo_Image
                    lstCampiReport_Foglio.Add(dc_LabelAndValue)

                    dc_LabelAndValue = New Reports.clsCampoReport()
                    dc_LabelAndValue.DataField = "Cognome"
                    dc_LabelAndValue.LabelIndex = 305
                    lstCampiReport_Foglio.Add(dc_LabelAndValue)
                    dc_LabelAndValue = New Reports.clsCampoReport()
                    dc_LabelAndValue.DataField = "Nome"
                    dc_LabelAndValue.LabelIndex = 306
                    lstCampiReport_Foglio.Add(dc_LabelAndValue)
                    dc_LabelAndValue = New Reports.clsCampoReport()
                    dc_LabelAndValue.DataField = "Indirizzo"
                    dc_LabelAndValue.LabelIndex = 307
                    lstCampiReport_Foglio.Add(dc_LabelAndValue)
                    dc_LabelAndValue = New Reports.clsCampoReport()
                    dc_LabelAndValue.DataField = "Cap"
                    dc_LabelAndValue.LabelIndex = 308
                    lstCampiReport_Foglio.Add(dc_LabelAndValue)
                    dc_LabelAndValue = New Reports.clsCampoReport()
                    dc_LabelAndValue.DataField = "Citta"
                    dc_LabelAndValue.LabelIndex = 309
                    lstCampiReport_Foglio.Add(dc_LabelAndValue)
                    dc_LabelAndValue = New Reports.clsCampoReport()
                    dc_LabelAndValue.DataField = "Provincia"
                    dc_LabelAndValue.LabelIndex = 310
                    lstCampiReport_Foglio.Add(dc_LabelAndValue)
                    dc_LabelAndValue = New Reports.clsCampoReport()
                    dc_LabelAndValue.DataField = "Telefono"
                    dc_LabelAndValue.LabelIndex = 311
                    lstCampiReport_Foglio.Add(dc_LabelAndValue)
                    dc_LabelAndValue = New Reports.clsCampoReport()
                    dc_LabelAndValue.DataField = "Cellulare"
                    dc_LabelAndValue.LabelIndex = 312
                    lstCampiReport_Foglio.Add(dc_LabelAndValue)
                    dc_LabelAndValue = New Reports.clsCampoReport()
                    dc_LabelAndValue.DataField = "Mail"
                    dc_LabelAndValue.LabelIndex = 313
                    lstCampiReport_Foglio.Add(dc_LabelAndValue)

                    dc_LabelAndValue = New Reports.clsCampoReport()
                    dc_LabelAndValue.DataField = "ContrattoDescrizione"
                    dc_LabelAndValue.LabelIndex = 760
                    lstCampiReport_Foglio.Add(dc_LabelAndValue)
                    dc_LabelAndValue = New Reports.clsCampoReport()
                    dc_LabelAndValue.DataField = "ContrattoNote"
                    dc_LabelAndValue.LabelIndex = 761
                    lstCampiReport_Foglio.Add(dc_LabelAndValue)

                    dc_LabelAndValue = New Reports.clsCampoReport()
                    dc_LabelAndValue.DataField = "DataAssunzione"
                    dc_LabelAndValue.LabelIndex = 320
                    lstCampiReport_Foglio.Add(dc_LabelAndValue)
                    dc_LabelAndValue = New Reports.clsCampoReport()
                    dc_LabelAndValue.DataField = "DataLicenziamento"
                    dc_LabelAndValue.LabelIndex = 321
                    lstCampiReport_Foglio.Add(dc_LabelAndValue)

                    dc_LabelAndValue = New Reports.clsCampoReport()
                    dc_LabelAndValue.DataField = "Note"
                    dc_LabelAndValue.LabelIndex = 314
                    ' The notes field is dropped from the sheet when it has no value.
                    dc_LabelAndValue.SuppressIfNoValue = True
                    lstCampiReport_Foglio.Add(dc_LabelAndValue)

                    'definisce campi della tabella Campi
                    With dtStampa.Columns
                        ' dtStampa copies the archive's column names and types, then every row
                        ' position by position, so both tables must keep the same column order.
                        For Each col As DataColumn In GestioneDipendenti.dtArchivio.Columns
                            .Add(col.ToString, col.DataType)
                        Next
                    End With

                    'riempie tabelle con i record dei dipendenti
                    For Each rowArchivio As DataRow In GestioneDipendenti.dtArchivio.Rows
                        rowFoglio = dtStampa.Rows.Add
                        For i As Integer = 0 To GestioneDipendenti.dtArchivio.Columns.Count - 1
                            rowFoglio.Item(i) = rowArchivio.Item(i)
                        Next
                    Next


                    dtStampa.TableName = "AnagraficaDipendenti"


                    Dim rptDipendenti As New Reports.ReportConfig_New
                    With rptDipendenti
                        .ConfigurazioniSoftware = ConfigurazioniSoftware
                        .ReportName = "DIPENDENTI"

                        .CampiReport = lstCampiReport_Foglio
                        .PathImages = ConfigurazioniSoftware.PercorsoFilesFoto

                        .dtDetails = dtStampa
                        ' VIDEO opens a preview, STAMPA prints directly.
                        If e.Button.Tag.ToString = "VIDEO" Then
                            .TipoDiStampa = Reports.ReportConfig_New.valTipoDiStampa.Video
                        Else
                            .TipoDiStampa = Reports.ReportConfig_New.valTipoDiStampa.StampaDiretta
                        End If
                        .ShowDialog()
                        .Dispose()
                    End With


                    dtStampa.Dispose()

                    Me.Cursor = Cursors.Default
                End If
            Case "WORD"
                If FunzioniFiles.File.TestaEsistenza(GestioneDipendenti.FileArchivio) Then
                    Me.Cursor = Cursors.WaitCursor

                    With New StampaParametri
                        .ConfigurazioniSoftware = ConfigurazioniSoftware


                        .ShowDialog()

                        .Dispose()
                    End With

                    Me.Cursor = Cursors.Default
                End If


            Case "HELP"
                If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    ConfigurazioniSoftware.Help_Avvia("Anagrafica Dipendenti")
                Else
                    ConfigurazioniSoftware.Help_Avvia("Employees File")
                End If
            Case "ALLEGATI"
                FunzioniToolbar("ALLEGATI")
        End Select
    End Sub

    ''' <summary>
    ''' Central action dispatcher shared by the toolbar, shortcut keys, Load and ELIMINA itself.
    ''' Every action that leaves the current record first asks to discard unsaved changes when
    ''' bModifica is set. Each path then reloads fields, grids and lists for the record now shown
    ''' and ends with bModifica cleared.
    ''' </summary>
    Private Sub FunzioniToolbar(ByVal CodiceFunzione As String)
        Select Case CodiceFunzione
            Case "NUOVO"
                If bModifica AndAlso MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(107) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(108), ConfigurazioniSoftware.DescrizioniInLingua.Item(109), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.No Then Exit Sub
                Me.Cursor = Cursors.WaitCursor
                ConfigurazioniSoftware.AzzeraForm(Me)
                AggiornaGrid()

                ' Residual hours, attachments and the photo are not bound to fields, so they are
                ' cleared here; the cursor ends in the surname box.
                OrariResiduiList.Clear()
                AllegatiList.Clear()
                txtCodice.Text = String.Empty
                TogliFotoMostrata()
                txtCognome.Focus()
                bModifica = False
                Me.Cursor = Cursors.Default

            Case "SALVA"
                ' The duplicate check runs only for a new record with both names filled while the
                ' archive has rows. An existing employee with the same surname and name (Codice
                ' above 0) blocks the save with a message.
                If (txtCodice.Text.Trim.Length = 0) AndAlso (GestioneDipendenti.dtArchivio.Rows.Count > 0) AndAlso (txtCognome.Text.Trim.Length > 0) AndAlso (txtNome.Text.Trim.Length > 0) Then
                    Dim DatiPersonali_Esistenti As Configurazioni.DipendenteClass = GestioneDipendenti.GetDipendente_ByCognomeNome(txtCognome.Text.Trim, txtNome.Text.Trim)
                    If DatiPersonali_Esistenti.Codice > 0 Then
                        MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(114) & Environment.NewLine & DatiPersonali_Esistenti.Cognome & " " & DatiPersonali_Esistenti.Nome & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(115), ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Exit Sub
                    End If
                End If
                Me.Cursor = Cursors.WaitCursor

                Dim RigaDaSalvare As DataRow
                If txtCodice.Text.Trim.Length = 0 Then
                    ' For the first employee the archive table is replaced with one built by
                    ' CreateTable from this form. The new code comes from GetFreeNumber before the
                    ' row is added.
                    If GestioneDipendenti.dtArchivio.Rows.Count = 0 Then GestioneDipendenti.dtArchivio = ConfigurazioniSoftware.CreateTable(Me)
                    txtCodice.Text = GestioneDipendenti.GetFreeNumber.ToString
                    RigaDaSalvare = GestioneDipendenti.dtArchivio.Rows.Add()
                Else
                    RigaDaSalvare = RowDipendente
                End If

                ' "No dismissal date" is stored as a dismissal date equal to the hire date, the
                ' convention AggiornaGrid reads back.
                If txtDataLicenziamento.Text = txtDataLicenziamento.NoDataValue Then
                    txtDataLicenziamento.Value = txtDataAssunzione.Value
                End If

                ' SalvataggioDati copies the form into RigaDaSalvare. Only when it returns True
                ' are standard hours, attachments, residual hours, costs and reminders saved.
                If ConfigurazioniSoftware.SalvataggioDati(Me, RigaDaSalvare) Then
                    '************************
                    'Orari standard
                    '************************
                    If DefinisciOrariStandard Then
                        ' UpdateData commits a cell still being edited into dtGiorni before it is
                        ' read.
                        gridOreStandard.UpdateData()
                        dtGiorni.AcceptChanges()
                    End If

                    GestioneDipendenti.SaveAllegati(Integer.Parse(txtCodice.Text), AllegatiList)

                    Dim ListaOreStandard As New List(Of Configurazioni.OrarioStandardClass)
                    Dim giorno As Integer = 0
                    ' Columns are read in table order, so Giorno sets the day before the hour
                    ' columns of the same row. Only Ore_ columns produce entries, each reading its
                    ' paired Minuti_ column through Replace. Ore_12_3 = 8 and Minuti_12_3 = 30 on
                    ' day 2 give job 12, configuration 3, day 2, 8 h 30 min; pairs with no
                    ' positive value are skipped.
                    For Each rowGriglia As DataRow In dtGiorni.Rows
                        For Each col As DataColumn In dtGiorni.Columns
                            Select Case col.ColumnName.ToLower
                                Case "giorno"
                                    giorno = DirectCast(rowGriglia.Item("Giorno"), Integer)
                                Case "giornodescrizione"
                                Case Else
                                    Dim OrarioStandard As New Configurazioni.OrarioStandardClass
                                    With OrarioStandard
                                        .DipendenteCodice = Integer.Parse(txtCodice.Text)
                                        .CodiceOrario = Integer.Parse(col.ColumnName.Split("_"c)(2))
                                        .CommessaCodice = Integer.Parse(col.ColumnName.Split("_"c)(1))
                                        .Giorno = giorno
                                        If col.ColumnName.StartsWith("Ore") Then
                                            If rowGriglia.Item(col.ColumnName) IsNot System.DBNull.Value Then
                                                If DirectCast(rowGriglia.Item(col.ColumnName), Integer) > 0 Then .Ore = DirectCast(rowGriglia.Item(col.ColumnName), Integer)
                                            End If
                                            If rowGriglia.Item(col.ColumnName.Replace("Ore", "Minuti")) IsNot System.DBNull.Value Then
                                                If DirectCast(rowGriglia.Item(col.ColumnName.Replace("Ore", "Minuti")), Integer) > 0 Then
                                                    .Minuti = DirectCast(rowGriglia.Item(col.ColumnName.Replace("Ore", "Minuti")), Integer)
                                                End If
                                            End If

                                            If (.Ore > 0) OrElse (.Minuti > 0) Then ListaOreStandard.Add(OrarioStandard)
                                        End If
                                    End With

                            End Select
                        Next

                    Next
                    ' Standard hours are replaced wholesale: all stored entries of the employee
                    ' are deleted, with −1 as second argument, before the new list is saved.
                    GestioneDipendenti.OreStandard_DeleteByParameter(Integer.Parse(txtCodice.Text), -1)
                    GestioneDipendenti.SaveOreStandard(ListaOreStandard)
                    GestioneDipendenti.SaveOrariResidui(Integer.Parse(txtCodice.Text), OrariResiduiList)

                    'Costi e ricavi
                    Dim Lista As New List(Of Configurazioni.CostoRicavoClass)
                    Dim ItemSave As Configurazioni.CostoRicavoClass
                    Dim HasSalva As Boolean

                    With dtCostiRicavi
                        For Each rowGriglia As DataRow In .Rows

                            ' A row flagged Elimina becomes one delete item carrying just its ID.
                            ' Other rows give one item per Costo_ column, with the hour code taken
                            ' from the column name and the paired Ricavo_ value. An item is kept
                            ' only if cost or revenue is above 0: Costo_2 = 15 and Ricavo_2 = 0
                            ' give hour 2 with cost 15.
                            If DirectCast(rowGriglia.Item("Elimina"), Boolean) Then
                                'inserisce record con flag ELimina
                                ItemSave = New Configurazioni.CostoRicavoClass
                                With ItemSave
                                    .DipendenteID = Integer.Parse(txtCodice.Text)
                                    .ID = DirectCast(rowGriglia.Item("ID"), Integer)
                                    .Elimina = True
                                End With
                                Lista.Add(ItemSave)
                            Else
                                For Each col As DataColumn In .Columns
                                    ' Reset for each column so a value found for one hour code is
                                    ' not carried into the next; Ricavo_ and other columns never
                                    ' set it.
                                    HasSalva = False

                                    If col.ColumnName.StartsWith("Costo") Then
                                        ItemSave = New Configurazioni.CostoRicavoClass
                                        With ItemSave
                                            .ID = DirectCast(rowGriglia.Item("ID"), Integer)
                                            .DipendenteID = Integer.Parse(txtCodice.Text)
                                            .DataDa = DirectCast(rowGriglia.Item("DataDa"), Date)
                                            .CommessaID = DirectCast(rowGriglia.Item("CommessaID"), Integer)
                                            .OrarioID = Integer.Parse(col.ColumnName.Split("_"c)(1))

                                            If rowGriglia.Item("Costo_" & .OrarioID) IsNot System.DBNull.Value Then
                                                If DirectCast(rowGriglia.Item("Costo_" & ItemSave.OrarioID), Double) > 0 Then
                                                    ItemSave.Costo = DirectCast(rowGriglia.Item("Costo_" & ItemSave.OrarioID), Double)
                                                    HasSalva = True
                                                End If
                                            End If
                                            If rowGriglia.Item("Ricavo_" & .OrarioID) IsNot System.DBNull.Value Then
                                                If DirectCast(rowGriglia.Item("Ricavo_" & .OrarioID), Double) > 0 Then
                                                    ItemSave.Ricavo = DirectCast(rowGriglia.Item("Ricavo_" & .OrarioID), Double)
                                                    HasSalva = True
                                                End If
                                            End If
                                        End With
                                    End If

                                    If HasSalva Then Lista.Add(ItemSave)
                                Next
                            End If

                        Next
                    End With
                    GestioneCostiRicavi.Save(Lista)

                    'SCADENZE
                    gridScadenze.UpdateData()
                    ' After the grid's edits are committed, rows without a date are skipped. A row
                    ' with no ID is new and so carries no old date. Rows flagged Elimina reach
                    ' GestioneAppunti.Save with the flag set.
                    dtScadenze.AcceptChanges()

                    Dim ListaAppunti As New List(Of Configurazioni.AppuntoClass)

                    For Each rowLista As DataRow In dtScadenze.Rows
                        If rowLista.Item("DataSegnalazione") IsNot System.DBNull.Value Then
                            Dim LstItem As New Configurazioni.AppuntoClass()
                            With LstItem
                                If rowLista.Item("ID") IsNot System.DBNull.Value Then
                                    .DataSegnalazioneOld = DirectCast(rowLista.Item("DataSegnalazioneOld"), Date)
                                    .ID = DirectCast(rowLista.Item("ID"), Integer)
                                End If
                                .DipendenteID = Integer.Parse(txtCodice.Text)
                                .DataSegnalazione = DirectCast(rowLista.Item("DataSegnalazione"), Date)
                                If rowLista.Item("Nota") IsNot System.DBNull.Value Then
                                    .Nota = rowLista.Item("Nota").ToString
                                End If
                                If rowLista.Item("DaSegnalare") IsNot System.DBNull.Value Then
                                    .DaSegnalare = DirectCast(rowLista.Item("DaSegnalare"), Boolean)
                                End If
                                If rowLista.Item("Elimina") IsNot System.DBNull.Value Then
                                    .Elimina = DirectCast(rowLista.Item("Elimina"), Boolean)
                                End If
                            End With
                            ListaAppunti.Add(LstItem)
                        End If
                    Next
                    GestioneAppunti.Save(ListaAppunti)
                    '*************************
                    'tabelle di appoggio
                    '*************************
                    bModifica = False

                    ' FindString matches items by prefix, ignoring case, so a new value is added
                    ' only when no item starts with it: with "Alpha Team" listed, typing "Alpha"
                    ' adds nothing.
                    With cmbContrattoDescrizione
                        If .FindString(.Text.Trim) = -1 Then
                            .Items.Add(.Text.Trim)
                            .AutoCompleteSource = Windows.Forms.AutoCompleteSource.ListItems
                        End If
                    End With

                    With cmbSquadra
                        If .FindString(.Text.Trim) = -1 Then
                            .Items.Add(.Text.Trim)
                            .AutoCompleteSource = Windows.Forms.AutoCompleteSource.ListItems
                        End If
                    End With

                    ' When the archive file did not exist at load, the combo gets its display and
                    ' value members here, on the first save.
                    If cmbDipendentiMuovi.DataSource Is Nothing Then
                        cmbDipendentiMuovi.DisplayMember = "Codice"
                        cmbDipendentiMuovi.ValueMember = "Codice"
                    End If

                    ' Rebinding picks up a newly added employee. Setting Text to the code moves
                    ' the navigation cursor to it, and RowDipendente is then fetched, so the next
                    ' save updates this row instead of adding one.
                    cmbDipendentiMuovi.DataSource = GestioneDipendenti.Load("")
                    cmbDipendentiMuovi.Text = txtCodice.Text
                    RowDipendente = GestioneDipendenti.GetDipendenteRow(DirectCast(cmbDipendentiMuovi.SelectedValue, Integer))

                    AggiornaGrid()

                ElseIf RigaDaSalvare IsNot RowDipendente Then
                    ' A new row that SalvataggioDati could not fill is dropped with its code, so the
                    ' form stays a new record and the next save adds it again.
                    RigaDaSalvare.Delete()
                    txtCodice.Text = String.Empty
                End If
                ' SaveTable and the dismissal-date reset also run when SalvataggioDati returned
                ' False.
                GestioneDipendenti.SaveTable()
                If txtDataLicenziamento.Value = txtDataAssunzione.Value Then
                    txtDataLicenziamento.Text = String.Empty
                    txtDataLicenziamento.Format = DateTimePickerFormat.Custom
                    txtDataLicenziamento.CustomFormat = txtDataLicenziamento.NoDataValue

                End If
                Me.Cursor = Cursors.Default

            Case "ABBANDONA"
                Me.Cursor = Cursors.WaitCursor
                ' With a code, the form is refilled from RowDipendente with its photo and
                ' attachments are reloaded, discarding edits; with none, the form is cleared as
                ' for a new record.
                If txtCodice.Text.Length > 0 Then
                    ConfigurazioniSoftware.AzzeraForm(Me)
                    TogliFotoMostrata()
                    ConfigurazioniSoftware.RiempiForm(Me, RowDipendente)
                    If (txtFoto.Text.Trim.Length > 0) AndAlso FunzioniFiles.File.TestaEsistenza(ConfigurazioniSoftware.PercorsoFilesFoto & txtFoto.Text) Then picFoto.Image = System.Drawing.Image.FromFile(ConfigurazioniSoftware.PercorsoFilesFoto & txtFoto.Text)
                    If txtCodice.Text.Length > 0 Then
                        AllegatiList = GestioneDipendenti.LoadAllegati(Integer.Parse(txtCodice.Text))
                    End If
                    AggiornaGrid()

                Else
                    ConfigurazioniSoftware.AzzeraForm(Me)
                    TogliFotoMostrata()
                    AllegatiList.Clear()
                    AggiornaGrid()
                    txtCodice.Text = String.Empty
                End If
                bModifica = False
                Me.Cursor = Cursors.Default

            Case "ELIMINA"
                ' Needs a current code and a confirmation that names the employee.
                If txtCodice.Text.Trim.Length = 0 OrElse MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(116) & Environment.NewLine & txtCognome.Text.Trim & " " & txtNome.Text.Trim & " ?", ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.No Then Exit Sub
                Me.Cursor = Cursors.WaitCursor
                ' The archive row is removed and saved before the code's standard hours, residual
                ' hours, attachments and reminders are deleted; the code is read from txtCodice,
                ' which is still filled at this point.
                GestioneDipendenti.dtArchivio.Rows.Remove(RowDipendente)
                GestioneDipendenti.SaveTable()
                ' Rebound so that navigation no longer lands on the deleted code.
                cmbDipendentiMuovi.DataSource = GestioneDipendenti.Load("")
                Dim CodiceDipendente As Integer = Integer.Parse(txtCodice.Text)
                GestioneDipendenti.OreStandard_DeleteByParameter(CodiceDipendente, -1)
                GestioneDipendenti.DeleteOrariResidui(CodiceDipendente)
                GestioneDipendenti.DeleteAllegati(CodiceDipendente)
                GestioneAppunti.DeleteForDipendente(CodiceDipendente)

                ConfigurazioniSoftware.AzzeraForm(Me)
                txtCodice.Text = String.Empty
                TogliFotoMostrata()
                OrariResiduiList.Clear()
                AllegatiList.Clear()
                bModifica = False
                Me.Cursor = Cursors.Default
                ' After deletion the form moves to the first employee; with an empty archive PRIMO
                ' exits at once and leaves the cleared form.
                FunzioniToolbar("PRIMO")

            Case "PRIMO"
                If GestioneDipendenti.dtArchivio.Rows.Count = 0 OrElse (bModifica AndAlso MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(107) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(108), ConfigurazioniSoftware.DescrizioniInLingua.Item(109), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.No) Then Exit Sub
                Me.Cursor = Cursors.WaitCursor
                ConfigurazioniSoftware.AzzeraForm(Me)
                TogliFotoMostrata()
                ' Selecting in the hidden combo yields the code, from which RowDipendente is
                ' fetched and loaded. The photo is loaded only when a name is stored and the file
                ' exists.
                cmbDipendentiMuovi.SelectedIndex = 0
                RowDipendente = GestioneDipendenti.GetDipendenteRow(DirectCast(cmbDipendentiMuovi.SelectedValue, Integer))
                ConfigurazioniSoftware.RiempiForm(Me, RowDipendente)
                If (txtFoto.Text.Trim.Length > 0) AndAlso FunzioniFiles.File.TestaEsistenza(ConfigurazioniSoftware.PercorsoFilesFoto & txtFoto.Text) Then picFoto.Image = System.Drawing.Image.FromFile(ConfigurazioniSoftware.PercorsoFilesFoto & txtFoto.Text)
                AggiornaGrid()
                If txtCodice.Text.Length > 0 Then
                    AllegatiList = GestioneDipendenti.LoadAllegati(Integer.Parse(txtCodice.Text))
                End If

                bModifica = False
                Me.Cursor = Cursors.Default

            Case "PRECEDENTE"
                ' Stops at the first employee, or when the combo shows no current code, besides
                ' the unsaved-changes check.
                If GestioneDipendenti.dtArchivio.Rows.Count = 0 OrElse cmbDipendentiMuovi.SelectedIndex = 0 OrElse cmbDipendentiMuovi.Text.Trim.Length = 0 OrElse (bModifica AndAlso MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(107) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(108), ConfigurazioniSoftware.DescrizioniInLingua.Item(109), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.No) Then Exit Sub
                Me.Cursor = Cursors.WaitCursor
                ' Indice is read before AzzeraForm runs. The combo passes through index 0 and then
                ' lands on Indice − 1, so index 4 goes to 3.
                Dim Indice As Integer = cmbDipendentiMuovi.SelectedIndex
                ConfigurazioniSoftware.AzzeraForm(Me)
                TogliFotoMostrata()
                cmbDipendentiMuovi.SelectedIndex = 0
                cmbDipendentiMuovi.SelectedIndex = Indice - 1
                RowDipendente = GestioneDipendenti.GetDipendenteRow(DirectCast(cmbDipendentiMuovi.SelectedValue, Integer))
                ConfigurazioniSoftware.RiempiForm(Me, RowDipendente)
                If (txtFoto.Text.Trim.Length > 0) AndAlso FunzioniFiles.File.TestaEsistenza(ConfigurazioniSoftware.PercorsoFilesFoto & txtFoto.Text) Then picFoto.Image = System.Drawing.Image.FromFile(ConfigurazioniSoftware.PercorsoFilesFoto & txtFoto.Text)
                AggiornaGrid()

                If txtCodice.Text.Length > 0 Then
                    AllegatiList = GestioneDipendenti.LoadAllegati(Integer.Parse(txtCodice.Text))
                End If

                bModifica = False
                Me.Cursor = Cursors.Default

            Case "SUCCESSIVO"
                ' Stops at the last employee (index Count − 1), or when the combo shows no current
                ' code, besides the unsaved-changes check.
                If GestioneDipendenti.dtArchivio.Rows.Count = 0 OrElse cmbDipendentiMuovi.SelectedIndex = cmbDipendentiMuovi.Items.Count - 1 OrElse cmbDipendentiMuovi.Text.Trim.Length = 0 OrElse (bModifica AndAlso MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(107) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(108), ConfigurazioniSoftware.DescrizioniInLingua.Item(109), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.No) Then Exit Sub
                Me.Cursor = Cursors.WaitCursor
                ' Same pattern as PRECEDENTE in the other direction: index 4 goes to 5.
                Dim Indice As Integer = cmbDipendentiMuovi.SelectedIndex
                ConfigurazioniSoftware.AzzeraForm(Me)
                TogliFotoMostrata()
                cmbDipendentiMuovi.SelectedIndex = 0
                cmbDipendentiMuovi.SelectedIndex = Indice + 1
                RowDipendente = GestioneDipendenti.GetDipendenteRow(DirectCast(cmbDipendentiMuovi.SelectedValue, Integer))
                ConfigurazioniSoftware.RiempiForm(Me, RowDipendente)
                If (txtFoto.Text.Trim.Length > 0) AndAlso FunzioniFiles.File.TestaEsistenza(ConfigurazioniSoftware.PercorsoFilesFoto & txtFoto.Text) Then picFoto.Image = System.Drawing.Image.FromFile(ConfigurazioniSoftware.PercorsoFilesFoto & txtFoto.Text)
                AggiornaGrid()

                If txtCodice.Text.Length > 0 Then
                    AllegatiList = GestioneDipendenti.LoadAllegati(Integer.Parse(txtCodice.Text))
                End If

                bModifica = False
                Me.Cursor = Cursors.Default

            Case "ULTIMO"
                If GestioneDipendenti.dtArchivio.Rows.Count = 0 OrElse (bModifica AndAlso MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(107) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(108), ConfigurazioniSoftware.DescrizioniInLingua.Item(109), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.No) Then Exit Sub
                Me.Cursor = Cursors.WaitCursor
                ConfigurazioniSoftware.AzzeraForm(Me)
                TogliFotoMostrata()
                ' Jumps to the combo's last item; the rest mirrors PRIMO.
                cmbDipendentiMuovi.SelectedIndex = cmbDipendentiMuovi.Items.Count - 1
                RowDipendente = GestioneDipendenti.GetDipendenteRow(DirectCast(cmbDipendentiMuovi.SelectedValue, Integer))
                ConfigurazioniSoftware.RiempiForm(Me, RowDipendente)
                If (txtFoto.Text.Trim.Length > 0) AndAlso FunzioniFiles.File.TestaEsistenza(ConfigurazioniSoftware.PercorsoFilesFoto & txtFoto.Text) Then picFoto.Image = System.Drawing.Image.FromFile(ConfigurazioniSoftware.PercorsoFilesFoto & txtFoto.Text)
                AggiornaGrid()

                If txtCodice.Text.Length > 0 Then
                    AllegatiList = GestioneDipendenti.LoadAllegati(Integer.Parse(txtCodice.Text))
                End If

                bModifica = False
                Me.Cursor = Cursors.Default

            Case "TROVA"
                If bModifica AndAlso MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(107) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(108), ConfigurazioniSoftware.DescrizioniInLingua.Item(109), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.No Then Exit Sub
                ' The edits are given up before RicercaDipendente handles the selection, so a
                ' cancelled search closes the form without asking again.
                bModifica = False
                RicercaDipendente()

            Case "ALLEGATI"
                ' Attachments dialog. It receives the current list, and only when the user
                ' confirms is the returned list kept and the form marked dirty. Nothing is written
                ' until SALVA calls SaveAllegati.
                With New Allegati
                    .ConfigurazioniSoftware = ConfigurazioniSoftware
                    .txtCognomeNome.Text = txtCognome.Text & " " & txtNome.Text
                    .AllegatiList = AllegatiList
                    .ShowDialog()
                    If .bSeleziona Then
                        AllegatiList = .AllegatiList
                        bModifica = True
                    End If
                    .Dispose()
                End With

        End Select

    End Sub

    ''' <summary>
    ''' Search dialog over the whole archive, shown only when the archive has rows and while this
    ''' form is hidden. A confirmed choice clears the form and fills it from the returned row. It
    ''' then loads photo, grids and attachments and syncs the navigation combo. Cancelling closes
    ''' this form, which is also what happens when the search opened at load is cancelled.
    ''' </summary>
    Private Sub RicercaDipendente()
        If GestioneDipendenti.dtArchivio.Rows.Count Then
            With New Ricerca.Dipendenti
                Me.Visible = False
                .ConfigurazioniSoftware = ConfigurazioniSoftware
                .dtDipendenti = GestioneDipendenti.dtArchivio
                .ShowDialog()
                If .bSeleziona Then
                    RowDipendente = .RowDipendente
                    ConfigurazioniSoftware.AzzeraForm(Me)
                    txtCodice.Text = String.Empty
                    TogliFotoMostrata()
                    ' The returned row may be Nothing; then the form stays cleared and no grids or
                    ' attachments are loaded.
                    If Not RowDipendente Is Nothing Then
                        ConfigurazioniSoftware.RiempiForm(Me, RowDipendente)
                        If (txtFoto.Text.Trim.Length > 0) AndAlso FunzioniFiles.File.TestaEsistenza(ConfigurazioniSoftware.PercorsoFilesFoto & txtFoto.Text) Then picFoto.Image = System.Drawing.Image.FromFile(ConfigurazioniSoftware.PercorsoFilesFoto & txtFoto.Text)
                        AggiornaGrid()
                        cmbDipendentiMuovi.Text = txtCodice.Text
                    End If

                    If txtCodice.Text.Length > 0 Then
                        AllegatiList = GestioneDipendenti.LoadAllegati(Integer.Parse(txtCodice.Text))
                    End If

                    Me.Visible = True
                Else
                    Me.Close()
                End If
                .Dispose()
            End With
        End If
    End Sub

    Public Property RicercaDaMenu() As Boolean
        Get
            Return _RicercaDaMenu
        End Get
        Set(ByVal value As Boolean)
            ' Assigns only when the value differs, which gives the same result as a plain
            ' assignment.
            If value <> _RicercaDaMenu Then _RicercaDaMenu = value
        End Set
    End Property

    ''' <summary>
    ''' Residual-hours dialog. It gets the current list and the configurations loaded for residuals;
    ''' its list replaces ours only when it reports HasSaved, and SALVA persists it.
    ''' </summary>
    Private Sub btnOreResidui_Click(ByVal sender As Object, ByVal e As EventArgs)
        '***************************
        'DEFINISCE CONFIGURAZIONI
        '***************************
        Dim frmOreResidui As New OrariResidui
        With frmOreResidui
            .ConfigurazioniSoftware = ConfigurazioniSoftware

            'prende gli item Validi
            .OrariResiduiList = OrariResiduiList

            'definisce le ore con residuo disponibili
            .OrariConfiguratiInArchivio = OrariWithResiduo_ConfiguratiInArchivio


            .ShowDialog()
            If .HasSaved Then
                OrariResiduiList = .OrariResiduiList
                bModifica = True
            End If
            .Dispose()
        End With
    End Sub

    Private Sub btnOreImporti_Click(ByVal sender As Object, ByVal e As EventArgs)
        '***************************
        'DEFINISCE CONFIGURAZIONI
        '***************************
        With New CostiRicavi
            .ConfigurazioniSoftware = ConfigurazioniSoftware

            ' The dialog receives a freshly loaded list of hour configurations and a copy of the
            ' current cost table. When it reports HasSaved, its table replaces dtCostiRicavi, whose
            ' rows SALVA then saves.
            .OrariConfiguratiInArchivio = GestioneOrariConfigurazione.Load("", False, False, False, False)

            'prende gli item Validi
            .dtCostiRicavi = dtCostiRicavi.Copy

            .ShowDialog()
            If .HasSaved Then
                dtCostiRicavi = .dtCostiRicavi
                bModifica = True
            End If
            .Dispose()
        End With
    End Sub

End Class
