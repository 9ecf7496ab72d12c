Imports System.Reflection
Imports System.Threading

''' <summary>
''' Test environment: a fresh copy of the shipped data folder for each test, one UI thread for
''' every form, scripted answers to the modal dialogs and message boxes the forms open, and
''' reflection on the forms' private members.
''' </summary>
Public Module Ambiente

    Private Host As Form
    Private ReadOnly Risposte As New Queue(Of KeyValuePair(Of Func(Of Form, Boolean), Action(Of Form)))
    ''' <summary>
    ''' The texts of the message boxes answered so far.
    ''' </summary>
    Public ReadOnly Messaggi As New List(Of String)
    Private ErroreDialogo As Exception

    ''' <summary>
    ''' Runs the action on the UI thread and waits for it; its exception is thrown here.
    ''' </summary>
    Public Sub SuUi(ByVal Azione As Action)
        Messaggi.Clear()
        If Host Is Nothing Then
            Dim Pronto As New ManualResetEvent(False)
            Dim Filo As New Thread(Sub()
                                       Host = New Form With {.ShowInTaskbar = False, .Opacity = 0}
                                       Dim Orologio As New Windows.Forms.Timer With {.Interval = 50, .Enabled = True}
                                       AddHandler Orologio.Tick, AddressOf Rispondi
                                       AddHandler Host.Load, Sub() Pronto.Set()
                                       Application.Run(Host)
                                   End Sub) With {.IsBackground = True}
            Filo.SetApartmentState(ApartmentState.STA)
            Filo.Start()
            Pronto.WaitOne()
        End If
        Dim Errore As Exception = Nothing
        Dim Finito As New ManualResetEvent(False)
        Host.BeginInvoke(New Action(Sub()
                                        Try
                                            Azione()
                                        Catch ex As Exception
                                            Errore = ex
                                        End Try
                                        Finito.Set()
                                    End Sub))
        ' A dialog that nobody answers would wait for ever: after a minute every form is closed.
        If Not Finito.WaitOne(60000) Then
            Errore = New TimeoutException("a dialog was left open")
            Do
                Host.BeginInvoke(New Action(Sub()
                                                For Each Aperta As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f IsNot Host AndAlso f.Visible).ToList
                                                    Aperta.Close()
                                                Next
                                            End Sub))
            Loop Until Finito.WaitOne(1000)
        End If
        If Errore Is Nothing Then Errore = ErroreDialogo
        ErroreDialogo = Nothing
        SyncLock Risposte
            Dim Rimaste As Integer = Risposte.Count
            Risposte.Clear()
            If Errore Is Nothing AndAlso Rimaste > 0 Then Errore = New InvalidOperationException(Rimaste & " expected dialogs never showed")
        End SyncLock
        For Each Aperta As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f IsNot Host).ToList
            Host.Invoke(New Action(Sub() Aperta.Dispose()))
        Next
        If Errore IsNot Nothing Then Throw New Exception(Errore.Message, Errore)
    End Sub

    ''' <summary>
    ''' The next modal form of type T that shows gets this action (it must close the form).
    ''' </summary>
    Public Sub Quando(Of T As Form)(ByVal Azione As Action(Of T))
        SyncLock Risposte
            Risposte.Enqueue(New KeyValuePair(Of Func(Of Form, Boolean), Action(Of Form))(Function(f) TypeOf f Is T, Sub(f) Azione(DirectCast(f, T))))
        End SyncLock
    End Sub

    ''' <summary>
    ''' The next message box is answered with this result; its text goes into Messaggi.
    ''' </summary>
    Public Sub Rispondi(ByVal Risultato As DialogResult)
        SyncLock Risposte
            Risposte.Enqueue(New KeyValuePair(Of Func(Of Form, Boolean), Action(Of Form))(
                Function(f) f.GetType.Name = "MessageBoxForm",
                Sub(f)
                    Messaggi.Add(f.Text & ": " & Leggi(f, "msgbox_text").ToString)
                    f.DialogResult = Risultato
                End Sub))
        End SyncLock
    End Sub

    Private Sub Rispondi(ByVal sender As Object, ByVal e As EventArgs)
        Dim Prossima As KeyValuePair(Of Func(Of Form, Boolean), Action(Of Form))
        Dim Modulo As Form
        SyncLock Risposte
            If Risposte.Count = 0 Then Return
            Prossima = Risposte.Peek
            Modulo = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Visible AndAlso Prossima.Key.Invoke(f))
            If Modulo Is Nothing Then Return
            Risposte.Dequeue()
        End SyncLock
        ' Run after the tick, so that a dialog the action opens finds the timer free.
        Host.BeginInvoke(New Action(Sub()
                                        Try
                                            Prossima.Value.Invoke(Modulo)
                                        Catch ex As Exception
                                            If ErroreDialogo Is Nothing Then ErroreDialogo = ex
                                            Modulo.Close()
                                        End Try
                                    End Sub))
    End Sub

    ''' <summary>
    ''' A new data folder holding a copy of the shipped files.
    ''' </summary>
    Public Function NuovaCartellaDati() As String
        Dim Cartella As String = IO.Path.Combine(IO.Path.GetTempPath, "dipendenti-test-" & Guid.NewGuid.ToString("N"))
        Dim Origine As String = IO.Path.Combine(IO.Path.GetDirectoryName(Assembly.GetExecutingAssembly.Location), "Dati")
        For Each File As String In IO.Directory.GetFiles(Origine, "*", IO.SearchOption.AllDirectories)
            Dim Destinazione As String = Cartella & File.Substring(Origine.Length)
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(Destinazione))
            IO.File.Copy(File, Destinazione)
        Next
        Return Cartella
    End Function

    ''' <summary>
    ''' The private field or property of an object, searched up its base classes.
    ''' </summary>
    Public Function Leggi(ByVal Oggetto As Object, ByVal Nome As String) As Object
        Dim Tipo As Type = Oggetto.GetType
        Do While Tipo IsNot Nothing
            Dim Campo As FieldInfo = Tipo.GetField(Nome, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly)
            If Campo IsNot Nothing Then Return Campo.GetValue(Oggetto)
            Dim Proprieta As PropertyInfo = Tipo.GetProperty(Nome, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly)
            If Proprieta IsNot Nothing Then Return Proprieta.GetValue(Oggetto)
            Tipo = Tipo.BaseType
        Loop
        Throw New MissingMemberException(Oggetto.GetType.Name, Nome)
    End Function

    Public Function Leggi(Of T)(ByVal Oggetto As Object, ByVal Nome As String) As T
        Return DirectCast(Leggi(Oggetto, Nome), T)
    End Function

    ''' <summary>
    ''' Calls a private method of an object.
    ''' </summary>
    Public Function Chiama(ByVal Oggetto As Object, ByVal Nome As String, ParamArray Argomenti() As Object) As Object
        Try
            Return Oggetto.GetType.GetMethod(Nome, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).Invoke(Oggetto, Argomenti)
        Catch ex As TargetInvocationException
            Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
            Return Nothing
        End Try
    End Function
End Module

''' <summary>
''' Forms of the program opened and driven as a user would: toolbar buttons, keys, clicks.
''' </summary>
Public Module Azioni

    ''' <summary>
    ''' The register as Programma.Main builds it, shown on the data folder.
    ''' </summary>
    Public Function ApriAnagrafica(ByVal Cartella As String) As Anagrafica
        Dim Modulo As New Anagrafica With {.ConfigurazioniSoftware = New Configurazioni.ConfigurazioniSoftware(Cartella)}
        Modulo.Show()
        Application.DoEvents()
        Return Modulo
    End Function

    ''' <summary>
    ''' Clicks the toolbar button of the form whose Tag is given.
    ''' </summary>
    Public Sub Premi(ByVal Modulo As Form, ByVal Tag As String)
        Dim Barra As Configurazioni.MyToolBar = Modulo.Controls.OfType(Of Configurazioni.MyToolBar)().First
        Dim Bottone As ToolBarButton = Barra.Buttons.Cast(Of ToolBarButton).First(Function(b) Tag.Equals(b.Tag))
        Chiama(Barra, "OnButtonClick", New ToolBarButtonClickEventArgs(Bottone))
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Presses a key on the form.
    ''' </summary>
    Public Sub Tasto(ByVal Modulo As Form, ByVal Chiave As Keys)
        Chiama(Modulo, "OnKeyDown", New KeyEventArgs(Chiave))
        Application.DoEvents()
    End Sub

    Public Sub Clic(ByVal Bottone As Button)
        Bottone.PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Puts a fake xdg-open first on the PATH; the file returned receives the arguments of every
    ''' call.
    ''' </summary>
    Public Function VisualizzatoreFinto() As String
        Dim Cartella As String = IO.Path.Combine(IO.Path.GetTempPath, "visualizzatore-" & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(Cartella)
        Dim Registro As String = IO.Path.Combine(Cartella, "aperti.txt")
        IO.File.WriteAllText(IO.Path.Combine(Cartella, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$@"" >> '" & Registro & "'" & vbLf)
        Process.Start("chmod", "+x """ & IO.Path.Combine(Cartella, "xdg-open") & """").WaitForExit()
        Environment.SetEnvironmentVariable("PATH", Cartella & IO.Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
        Return Registro
    End Function

    ''' <summary>
    ''' The lines written by the fake viewer, waiting a moment for the process.
    ''' </summary>
    Public Function Aperti(ByVal Registro As String, ByVal Quanti As Integer) As String()
        For i As Integer = 1 To 50
            If IO.File.Exists(Registro) AndAlso IO.File.ReadAllLines(Registro).Length >= Quanti Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Return If(IO.File.Exists(Registro), IO.File.ReadAllLines(Registro), New String() {})
    End Function

    ''' <summary>
    ''' Pairs of visible sibling controls that overlap, in the container and below it.
    ''' </summary>
    Public Function Sovrapposti(ByVal Contenitore As Control) As List(Of String)
        Dim Elenco As New List(Of String)
        Dim Visibili = Contenitore.Controls.Cast(Of Control).Where(Function(c) c.Visible AndAlso Not TypeOf c Is ToolBar).ToList
        For i As Integer = 0 To Visibili.Count - 1
            For j As Integer = i + 1 To Visibili.Count - 1
                If Visibili(i).Bounds.IntersectsWith(Visibili(j).Bounds) Then Elenco.Add(Visibili(i).Name & Visibili(i).Text & " ~ " & Visibili(j).Name & Visibili(j).Text)
            Next
            If TypeOf Visibili(i) Is Configurazioni.MyPanel Then Elenco.AddRange(Sovrapposti(Visibili(i)))
        Next
        Return Elenco
    End Function
End Module

''' <summary>
''' Typing into the register's fields as a user does: the field gets the focus, takes the text,
''' and the form sees the key press.
''' </summary>
Public Module Digitazione

    Public Sub Scrivi(ByVal Modulo As Form, ByVal NomeCampo As String, ByVal Testo As String)
        Dim Campo As Control = Leggi(Of Control)(Modulo, NomeCampo)
        Chiama(Campo, "OnEnter", EventArgs.Empty)
        Campo.Text = Testo
        Chiama(Modulo, "OnKeyPress", New KeyPressEventArgs("x"c))
    End Sub

    Public Function Testo(ByVal Modulo As Form, ByVal NomeCampo As String) As String
        Return Leggi(Of Control)(Modulo, NomeCampo).Text
    End Function

    ''' <summary>
    ''' A new employee typed in and saved; returns its code.
    ''' </summary>
    Public Function Inserisci(ByVal Modulo As Form, ByVal Cognome As String, ByVal Nome As String, ByVal TipoAssunzione As Integer, ParamArray Campi() As String) As String
        Premi(Modulo, "NUOVO")
        Scrivi(Modulo, "txtCognome", Cognome)
        Scrivi(Modulo, "txtNome", Nome)
        Leggi(Of ComboBox)(Modulo, "cmbTipoAssunzione").SelectedValue = TipoAssunzione
        For i As Integer = 0 To Campi.Length - 2 Step 2
            Scrivi(Modulo, Campi(i), Campi(i + 1))
        Next
        Premi(Modulo, "SALVA")
        Return Testo(Modulo, "txtCodice")
    End Function
End Module

Public Module Dialoghi

    ''' <summary>
    ''' Clicks the dialog's button that shows the text.
    ''' </summary>
    Public Sub Clicca(ByVal Dialogo As Control, ByVal TestoBottone As String)
        Dim Bottone As Button = Tutti(Dialogo).OfType(Of Button).First(Function(b) b.Text = TestoBottone)
        Bottone.PerformClick()
    End Sub

    ''' <summary>
    ''' Confirms a dialog with its Conferma button.
    ''' </summary>
    Public Sub Conferma(ByVal Dialogo As Form)
        Clicca(Dialogo, "Conferma")
    End Sub

    Public Function Tutti(ByVal Contenitore As Control) As IEnumerable(Of Control)
        Return Contenitore.Controls.Cast(Of Control).SelectMany(Function(c) {c}.Concat(Tutti(c)))
    End Function
End Module

''' <summary>
''' Mono's file dialogs are forms of the internal type DialogForm: a name box (the plain
''' ComboBox) and the Open button (AcceptButton). They are answered by a timer of their own, so
''' a file dialog opened from a dialog that Quando is answering gets its answer too.
''' </summary>
Public Module DialoghiFile

    ''' <summary>
    ''' The next file dialog that shows gets these full paths in its name box (quoted when
    ''' several) and is confirmed with its Open button.
    ''' </summary>
    Public Sub ScegliFile(ByVal ParamArray Percorsi() As String)
        Dim Orologio As New Windows.Forms.Timer With {.Interval = 50}
        Dim Visto As Integer = 0
        AddHandler Orologio.Tick, Sub()
                                      Dim Dialogo As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Visible AndAlso f.GetType.Name = "DialogForm")
                                      If Dialogo Is Nothing Then Return
                                      ' Closed while Mono still makes the folder's thumbnails, the dialog deadlocks: wait for them.
                                      Visto += 1
                                      If Visto < 10 Then Return
                                      Orologio.Dispose()
                                      Dialogo.Controls.OfType(Of ComboBox).First(Function(c) c.GetType Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown).Text =
                                          If(Percorsi.Length = 1, Percorsi(0), String.Join(" ", Percorsi.Select(Function(p) """" & p & """")))
                                      DirectCast(Dialogo.AcceptButton, Button).PerformClick()
                                  End Sub
        Orologio.Start()
    End Sub
End Module
