''' <summary>
''' Settings of the program, built once on the data folder and handed to every form and manager:
''' options, texts in the user's language, constants, image lists, folders, and the standard
''' setup, layout and data binding of the forms.
''' </summary>
Public Class ConfigurazioniSoftware

    Private Const LarghezzaProgetto As Integer = 1920
    Private Const AltezzaProgetto As Integer = 1080

    ''' <summary>
    ''' The data folder, ending with a separator.
    ''' </summary>
    Public ReadOnly PercorsoDati As String
    Public ReadOnly PercorsoFilesFoto, PercorsoFilesLoghi, PercorsoFilesDoc, PercorsoFilesPdf As String
    Public ReadOnly CurrentOptions As Opzioni
    Public ReadOnly DescrizioniInLingua As New Dictionary(Of Integer, String)
    Public ReadOnly Constants As New Costanti
    Public ReadOnly imlStandard As New ImageList With {.ImageSize = New Size(24, 24), .ColorDepth = ColorDepth.Depth32Bit}
    Public ReadOnly imlCheck As New ImageList With {.ImageSize = New Size(16, 16), .ColorDepth = ColorDepth.Depth32Bit}
    ''' <summary>
    ''' The week days from Monday: the key ends with the day number 1 to 7, the value is the
    ''' day's name in the user's language.
    ''' </summary>
    Public ReadOnly collGiorni As New Dictionary(Of String, String)

    Public Sub New(ByVal Percorso As String)
        PercorsoDati = IO.Path.GetFullPath(Percorso).TrimEnd(IO.Path.DirectorySeparatorChar) & IO.Path.DirectorySeparatorChar
        CurrentOptions = Opzioni.Leggi(PercorsoDati & "Opzioni.xml")
        For Each Riga As String In IO.File.ReadAllLines(PercorsoDati & "Lingua_" & CurrentOptions.LinguaUtente & ".txt")
            Dim Uguale As Integer = Riga.IndexOf("="c)
            If Uguale > 0 Then DescrizioniInLingua(Integer.Parse(Riga.Substring(0, Uguale))) = Riga.Substring(Uguale + 1)
        Next
        PercorsoFilesFoto = Cartella("Foto")
        PercorsoFilesLoghi = Cartella("Loghi")
        PercorsoFilesDoc = Cartella("Doc")
        PercorsoFilesPdf = Cartella("Pdf")

        Dim Cultura As New Globalization.CultureInfo(If(CurrentOptions.LinguaUtente = "ITALIANO", "it-IT", "en-GB"))
        For Giorno As Integer = 1 To 7
            Dim Nome As String = Cultura.DateTimeFormat.GetDayName(CType(Giorno Mod 7, DayOfWeek))
            collGiorni.Add("Giorno" & Giorno, Cultura.TextInfo.ToTitleCase(Nome))
        Next

        With Constants.Screen
            .Width_FattoreMoltiplicativo = Screen.PrimaryScreen.Bounds.Width / LarghezzaProgetto
            .Height_FattoreMoltiplicativo = Screen.PrimaryScreen.Bounds.Height / AltezzaProgetto
        End With

        For Each Chiave As String In {"HELP", "NUOVO", "SALVA", "ABBANDONA", "ELIMINA", "PRIMO", "PRECEDENTE", "SUCCESSIVO", "ULTIMO", "TROVA", "VIDEO", "STAMPA", "WORD", "ATTACH", "SCANNER", "APRI"}
            imlStandard.Images.Add(Chiave, Segnaposto(Chiave, imlStandard.ImageSize))
        Next
        imlCheck.Images.Add("ON", Spunta(True))
        imlCheck.Images.Add("OFF", Spunta(False))
    End Sub

    Private Function Cartella(ByVal Nome As String) As String
        Return IO.Directory.CreateDirectory(PercorsoDati & Nome).FullName & IO.Path.DirectorySeparatorChar
    End Function

    ''' <summary>
    ''' Placeholder image of a toolbar key: a coloured tile with the key's first letters.
    ''' </summary>
    Private Shared Function Segnaposto(ByVal Chiave As String, ByVal Dimensione As Size) As Image
        Dim Immagine As New Bitmap(Dimensione.Width, Dimensione.Height)
        Using g As Graphics = Graphics.FromImage(Immagine), Carattere As New Font(FontFamily.GenericSansSerif, 7, FontStyle.Bold)
            Dim Tinta As Integer = Math.Abs(Chiave.GetHashCode Mod 360)
            Using Sfondo As New SolidBrush(Color.FromArgb(255, 60 + Tinta Mod 140, 80 + (Tinta * 7) Mod 120, 120 + (Tinta * 13) Mod 120))
                g.FillRectangle(Sfondo, 1, 1, Dimensione.Width - 2, Dimensione.Height - 2)
            End Using
            TextRenderer.DrawText(g, Chiave.Substring(0, 2), Carattere, New Rectangle(Point.Empty, Dimensione), Color.White, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
        End Using
        Return Immagine
    End Function

    ''' <summary>
    ''' Check mark image: ON a green box with a tick, OFF an empty white box.
    ''' </summary>
    Private Shared Function Spunta(ByVal Attivo As Boolean) As Image
        Dim Immagine As New Bitmap(16, 16)
        Using g As Graphics = Graphics.FromImage(Immagine), Tratto As New Pen(Color.White, 2)
            g.FillRectangle(If(Attivo, Brushes.SeaGreen, Brushes.White), 1, 1, 13, 13)
            g.DrawRectangle(Pens.DimGray, 1, 1, 13, 13)
            If Attivo Then g.DrawLines(Tratto, {New Point(4, 8), New Point(7, 11), New Point(12, 4)})
        End Using
        Return Immagine
    End Function

#Region "Costanti"
    Public Class Costanti
        Public ReadOnly Application As New CostantiApplicazione
        Public ReadOnly Screen As New CostantiSchermo
        Public ReadOnly Key As New CostantiTasti
        Public ReadOnly Messages As New CostantiMessaggi
    End Class

    Public Class CostantiApplicazione
        Public ReadOnly Versione As String = "1.0"
    End Class

    ''' <summary>
    ''' Screen size over the size the forms were designed for; every distance is multiplied by it.
    ''' </summary>
    Public Class CostantiSchermo
        Public Width_FattoreMoltiplicativo As Double = 1
        Public Height_FattoreMoltiplicativo As Double = 1
    End Class

    Public Class CostantiTasti
        Public ReadOnly Help As Keys = Keys.F1
        Public ReadOnly Nuovo As Keys = Keys.F2
        Public ReadOnly Salva As Keys = Keys.F3
        Public ReadOnly Abbandona As Keys = Keys.F4
        Public ReadOnly Elimina As Keys = Keys.F8
        Public ReadOnly Ricerca As Keys = Keys.F6
    End Class

    ''' <summary>
    ''' Indices of DescrizioniInLingua.
    ''' </summary>
    Public Class CostantiMessaggi
        Public ReadOnly Attenzione As Integer = 10
        Public ReadOnly EliminaRigaGrid As Integer = 11
    End Class
#End Region

    ''' <summary>
    ''' Text of a hiring type (0 to 3).
    ''' </summary>
    Public Function GetDipendenteTipoAssunzioneDescription(ByVal TipoAssunzione As Integer) As String
        Return DescrizioniInLingua(824 + TipoAssunzione)
    End Function

    ''' <summary>
    ''' Opens the help page of the topic, Help/topic.html in the data folder, with the system's viewer.
    ''' </summary>
    Public Sub Help_Avvia(ByVal Argomento As String)
        ApriConVisualizzatore(PercorsoDati & "Help" & IO.Path.DirectorySeparatorChar & Argomento & ".html")
    End Sub

    ''' <summary>
    ''' Opens a file with the system's viewer: the shell on Windows, xdg-open elsewhere, since
    ''' Mono's shell execute starts only programs.
    ''' </summary>
    Public Shared Sub ApriConVisualizzatore(ByVal Percorso As String)
        If Environment.OSVersion.Platform = PlatformID.Unix Then
            Process.Start("xdg-open", ControlChars.Quote & Percorso & ControlChars.Quote)
        Else
            Process.Start(New ProcessStartInfo(Percorso) With {.UseShellExecute = True})
        End If
    End Sub

#Region "Form"
    ''' <summary>
    ''' Standard setup of a form: keys handled at form level, font, fixed border, icon.
    ''' </summary>
    Public Sub DefinizioneObjStd(ByVal Form As Form, Optional ByVal Opzione As String = "")
        With Form
            .KeyPreview = True
            .Font = New Font(FontFamily.GenericSansSerif, 8.25F)
            .FormBorderStyle = FormBorderStyle.FixedSingle
            .MaximizeBox = False
            .StartPosition = FormStartPosition.CenterScreen
            .Icon = Icon.FromHandle(DirectCast(imlStandard.Images("NUOVO"), Bitmap).GetHicon)
        End With
    End Sub

    ''' <summary>
    ''' Texts and layout of a form whose controls exist. Every control with IndiceDescrizione gets
    ''' that text (toolbar buttons as tooltip, grid columns as caption). Then each container, panels
    ''' first, puts its controls in rows by PosizioneRiga from the top (below the toolbar) and, in a
    ''' row, by PosizioneColonna from the left, a column starting at the same Left in every row;
    ''' controls without a column go to the left margin, controls without a row stay where they are.
    ''' Panels are sized to their content.
    ''' </summary>
    Public Sub ConfigurazioneStandardOggetti(ByVal Form As Form, Optional ByVal Opzione As Object = Nothing)
        ApplicaTesti(Form)
        Dim Inizio As Integer = 0
        For Each Barra As MyToolBar In Form.Controls.OfType(Of MyToolBar)()
            Inizio = Math.Max(Inizio, Barra.Height)
        Next
        Disponi(Form, Inizio)
    End Sub

    Private Sub ApplicaTesti(ByVal Contenitore As Control)
        For Each Oggetto As Control In Contenitore.Controls
            Dim Mio As IMyOggetto = TryCast(Oggetto, IMyOggetto)
            If Mio IsNot Nothing AndAlso Mio.IndiceDescrizione > 0 Then Oggetto.Text = DescrizioniInLingua(Mio.IndiceDescrizione)
            If TypeOf Oggetto Is MyLabel OrElse TypeOf Oggetto Is MyRadioButton Then
                Oggetto.Size = Oggetto.PreferredSize
            ElseIf TypeOf Oggetto Is MyButton AndAlso Not Oggetto.AutoSize AndAlso Mio.IndiceDescrizione > 0 Then
                Oggetto.Width = Math.Max(Oggetto.Width, TextRenderer.MeasureText(Oggetto.Text, Oggetto.Font).Width + 16)
            ElseIf TypeOf Oggetto Is MyToolBar Then
                For Each Bottone As ToolBarButton In DirectCast(Oggetto, MyToolBar).Buttons
                    If TypeOf Bottone Is MyToolBarButton AndAlso DirectCast(Bottone, MyToolBarButton).IndiceDescrizione > 0 Then Bottone.ToolTipText = DescrizioniInLingua(DirectCast(Bottone, MyToolBarButton).IndiceDescrizione)
                Next
            ElseIf TypeOf Oggetto Is MyDataGrid Then
                DirectCast(Oggetto, MyDataGrid).Configura(Me)
            End If
            If TypeOf Oggetto Is MyPanel Then ApplicaTesti(Oggetto)
        Next
    End Sub

    Private Sub Disponi(ByVal Contenitore As Control, ByVal Inizio As Integer)
        Dim Minimo As Boolean = If(Contenitore.Tag, String.Empty).ToString.Contains("SPACEMIN")
        Dim Margine As Integer = If(Minimo, 0, CInt(10 * Constants.Screen.Width_FattoreMoltiplicativo))
        Dim Spazio As Integer = CInt(If(Minimo, 4, 8) * Constants.Screen.Width_FattoreMoltiplicativo)
        Dim SpazioRiga As Integer = CInt(If(Minimo, 2, 8) * Constants.Screen.Height_FattoreMoltiplicativo)
        For Each Pannello As MyPanel In Contenitore.Controls.OfType(Of MyPanel)()
            Disponi(Pannello, 0)
        Next

        Dim Oggetti = Contenitore.Controls.OfType(Of IMyOggetto)().Where(Function(o) o.PosizioneRiga > 0).ToList
        Dim Righe = Oggetti.Select(Function(o) o.PosizioneRiga).Distinct.OrderBy(Function(r) r).ToList
        ' A column's Left: past the right edge of the nearest column before it in every row that
        ' uses it.
        Dim Colonne As New SortedDictionary(Of Integer, Integer)
        For Each Colonna As Integer In Oggetti.Select(Function(o) o.PosizioneColonna).Where(Function(c) c > 0).Distinct.OrderBy(Function(c) c)
            Dim Sinistra As Integer = Margine
            For Each Oggetto As IMyOggetto In Oggetti.Where(Function(o) o.PosizioneColonna = Colonna)
                Dim Precedente = Oggetti.Where(Function(o) o.PosizioneRiga = Oggetto.PosizioneRiga AndAlso o.PosizioneColonna > 0 AndAlso o.PosizioneColonna < Colonna).OrderBy(Function(o) o.PosizioneColonna).LastOrDefault
                If Precedente IsNot Nothing Then Sinistra = Math.Max(Sinistra, Colonne(Precedente.PosizioneColonna) + DirectCast(Precedente, Control).Width + Spazio)
            Next
            Colonne(Colonna) = Sinistra
        Next

        Dim Alto As Integer = Inizio + Margine + If(Contenitore Is Contenitore.TopLevelControl, SpazioRiga, 0)
        For Each Riga As Integer In Righe
            Dim InRiga = Oggetti.Where(Function(o) o.PosizioneRiga = Riga).Cast(Of Control)().ToList
            Dim Altezza As Integer = InRiga.Max(Function(c) c.Height)
            For Each Oggetto As Control In InRiga
                Dim Colonna As Integer = DirectCast(Oggetto, IMyOggetto).PosizioneColonna
                Oggetto.Location = New Point(If(Colonna > 0, Colonne(Colonna), Margine), Alto + (Altezza - Oggetto.Height) \ 2)
            Next
            Alto += Altezza + SpazioRiga
        Next

        If TypeOf Contenitore Is MyPanel AndAlso Contenitore.Controls.Count > 0 Then
            Contenitore.Size = New Size(Contenitore.Controls.Cast(Of Control).Max(Function(c) c.Right) + Margine, Contenitore.Controls.Cast(Of Control).Max(Function(c) c.Bottom) + Margine)
        End If
    End Sub
#End Region

#Region "Dati"
    ''' <summary>
    ''' The controls bound to an archive field, in panels too.
    ''' </summary>
    Private Shared Function Campi(ByVal Contenitore As Control) As List(Of Control)
        Dim Lista As New List(Of Control)
        For Each Oggetto As Control In Contenitore.Controls
            Dim Mio As IMyOggetto = TryCast(Oggetto, IMyOggetto)
            If Mio IsNot Nothing AndAlso Not String.IsNullOrEmpty(Mio.DataField) Then Lista.Add(Oggetto)
            If Oggetto.HasChildren Then Lista.AddRange(Campi(Oggetto))
        Next
        Return Lista
    End Function

    Private Shared Function ComboLegata(ByVal Oggetto As Control) As Boolean
        Return TypeOf Oggetto Is ComboBox AndAlso DirectCast(Oggetto, ComboBox).DataSource IsNot Nothing
    End Function

    ''' <summary>
    ''' Clears every bound field: dates to today, bound combos to their first item. A bound combo
    ''' passes through no selection, so its form sees the selection change even when the first
    ''' item was already selected.
    ''' </summary>
    Public Sub AzzeraForm(ByVal Form As Control)
        For Each Campo As Control In Campi(Form)
            If TypeOf Campo Is MyDateBox Then
                DirectCast(Campo, MyDateBox).Value = Date.Today
            ElseIf ComboLegata(Campo) Then
                DirectCast(Campo, ComboBox).SelectedIndex = -1
                DirectCast(Campo, ComboBox).SelectedIndex = If(DirectCast(Campo, ComboBox).Items.Count > 0, 0, -1)
            Else
                Campo.Text = String.Empty
            End If
        Next
    End Sub

    ''' <summary>
    ''' Fills every bound field from the row; fields the row lacks or holds empty stay as they are.
    ''' </summary>
    Public Sub RiempiForm(ByVal Form As Control, ByVal Riga As DataRow)
        For Each Campo As Control In Campi(Form)
            Dim Nome As String = DirectCast(Campo, IMyOggetto).DataField
            If Not Riga.Table.Columns.Contains(Nome) OrElse Riga.IsNull(Nome) Then Continue For
            If TypeOf Campo Is MyDateBox Then
                DirectCast(Campo, MyDateBox).Value = CDate(Riga(Nome))
            ElseIf ComboLegata(Campo) Then
                DirectCast(Campo, ComboBox).SelectedValue = Riga(Nome)
            Else
                Campo.Text = Riga(Nome).ToString
            End If
        Next
    End Sub

    ''' <summary>
    ''' Copies every bound field into the row, adding a column the row's table lacks. False when a
    ''' value does not fit its column.
    ''' </summary>
    Public Function SalvataggioDati(ByVal Form As Control, ByVal Riga As DataRow) As Boolean
        Try
            For Each Campo As Control In Campi(Form)
                Dim Nome As String = DirectCast(Campo, IMyOggetto).DataField
                If Not Riga.Table.Columns.Contains(Nome) Then Riga.Table.Columns.Add(Nome, TipoCampo(Campo))
                Dim Valore As Object
                If TypeOf Campo Is MyDateBox Then
                    Valore = DirectCast(Campo, MyDateBox).Value.Date
                ElseIf ComboLegata(Campo) Then
                    Valore = DirectCast(Campo, ComboBox).SelectedValue
                Else
                    Valore = Campo.Text.Trim
                End If
                If Valore Is Nothing OrElse (Riga.Table.Columns(Nome).DataType IsNot GetType(String) AndAlso Valore.Equals(String.Empty)) Then Valore = DBNull.Value
                Riga(Nome) = Valore
            Next
            Return True
        Catch ex As ArgumentException
            Return False
        Catch ex As FormatException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' An empty table with one column per bound field of the form.
    ''' </summary>
    Public Function CreateTable(ByVal Form As Control) As DataTable
        Dim Tabella As New DataTable(Form.Name)
        For Each Campo As Control In Campi(Form)
            Dim Nome As String = DirectCast(Campo, IMyOggetto).DataField
            If Not Tabella.Columns.Contains(Nome) Then Tabella.Columns.Add(Nome, TipoCampo(Campo))
        Next
        Return Tabella
    End Function

    Private Shared Function TipoCampo(ByVal Campo As Control) As Type
        If TypeOf Campo Is MyNumericBox Then Return GetType(Integer)
        If TypeOf Campo Is MyDateBox Then Return GetType(Date)
        If ComboLegata(Campo) AndAlso DirectCast(Campo, ComboBox).SelectedValue IsNot Nothing Then Return DirectCast(Campo, ComboBox).SelectedValue.GetType
        Return GetType(String)
    End Function
#End Region

End Class

''' <summary>
''' User options, kept in Opzioni.xml in the data folder.
''' </summary>
Public Class Opzioni
    Public Property LinguaUtente As String = "ITALIANO"
    Public Property FileSfondo As String = String.Empty
    Public Property DipendentiTesserino_Template As String = String.Empty

    Private Percorso As String

    Friend Shared Function Leggi(ByVal Percorso As String) As Opzioni
        Dim Letto As New Opzioni
        If IO.File.Exists(Percorso) Then
            Using Lettore As New IO.StreamReader(Percorso)
                Letto = DirectCast(New Xml.Serialization.XmlSerializer(GetType(Opzioni)).Deserialize(Lettore), Opzioni)
            End Using
        End If
        Letto.Percorso = Percorso
        Return Letto
    End Function

    ''' <summary>
    ''' Writes the options back to their file.
    ''' </summary>
    Public Sub Save()
        Using Scrittore As New IO.StreamWriter(Percorso)
            Call New Xml.Serialization.XmlSerializer(GetType(Opzioni)).Serialize(Scrittore, Me)
        End Using
    End Sub
End Class
