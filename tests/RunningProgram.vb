Imports System.Net
Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The program started as its Main starts it, with the test's working folder as its startup
''' folder; Close closes its window as a user does.
''' </summary>
Public Class RunningProgram
    Implements IDisposable

    Public ReadOnly Form As MainForm

    ' Every start runs on the same thread, as the window's synchronization context stays with the
    ' first thread that shows a window.
    Private Shared mainThread As Thread
    Private Shared ReadOnly startMain As New AutoResetEvent(False)
    Private Shared ReadOnly mainEnded As New AutoResetEvent(False)
    ' Mono's mark that a form has loaded and been shown; a dialog is answered only after that.
    Private Shared ReadOnly shownRaised As FieldInfo = GetType(Form).GetField("shown_raised", BindingFlags.NonPublic Or BindingFlags.Instance)
    ' A control of the window's thread, to reach that thread once the window is gone.
    Private quitter As Control

    Private Shared Sub RunMainOnRequest()
        Do
            startMain.WaitOne()
            ModFunctions.Main()
            mainEnded.Set()
        Loop
    End Sub

    ''' <summary>
    ''' Starts the program as on a first start: no network structure and no players yet.
    ''' </summary>
    Public Sub New()
        Dim data As String = Path.Combine(StartupFolder, "Application")
        If File.Exists(Path.Combine(data, "Settings", "NetworkStructure.xml")) Then File.Delete(Path.Combine(data, "Settings", "NetworkStructure.xml"))
        If Directory.Exists(Path.Combine(data, "EIZPlayer")) Then Directory.Delete(Path.Combine(data, "EIZPlayer"), True)
        ' The web dashboard, whose data folder the program writes to, is installed on this machine.
        Directory.CreateDirectory(Path.Combine(Path.GetPathRoot(StartupFolder), "Inetpub", "wwwroot", "tmlive", "Data"))
        GetType(ServerProcess).GetField("_thisInstance", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, Nothing)
        If mainThread Is Nothing Then
            mainThread = New Thread(AddressOf RunMainOnRequest)
            mainThread.SetApartmentState(ApartmentState.STA)
            mainThread.IsBackground = True
            mainThread.Start()
        End If
        startMain.Set()
        Dim deadline As Date = Now.AddSeconds(60)
        While Now < deadline AndAlso Form Is Nothing
            ' Only a window that has been shown is taken: Mono marks the window's thread a little after
            ' its handle, and an action sent before that would run on the test's thread.
            If Application.OpenForms.Count > 0 AndAlso CBool(shownRaised.GetValue(Application.OpenForms(0))) AndAlso Not Application.OpenForms(0).IsDisposed Then Form = TryCast(Application.OpenForms(0), MainForm)
            Thread.Sleep(100)
        End While
        Assert.NotNull(Form)
        OnWindow(Sub()
                     quitter = New Control()
                     Assert.NotEqual(IntPtr.Zero, quitter.Handle)
                 End Sub)
        Assert.NotNull(Post("<GARVATRO:authenticate xmlns:GARVATRO=""http://www.dalrenor.com""/>"))
        ' The clock's first tick fills the tree's images and runs its ten-minute jobs, letting other
        ' events run inside it: a test acts once it has ended.
        Assert.True(WaitFor(Function() ClockCount > 0))
    End Sub

    Public Shared ReadOnly Property StartupFolder As String
        Get
            Return Application.StartupPath
        End Get
    End Property

    ''' <summary>
    ''' Posts a SOAP envelope holding body to the program's HTTP service; Nothing when it does not
    ''' answer within a minute.
    ''' </summary>
    Public Shared Function Post(ByVal body As String) As String
        Dim envelope As String = "<SOAP:Envelope xmlns:SOAP=""http://schemas.xmlsoap.org/soap/envelope/""><SOAP:Body>" & body & "</SOAP:Body></SOAP:Envelope>"
        Dim deadline As Date = Now.AddSeconds(60)
        While Now < deadline
            Try
                Using client As New WebClient
                    client.Headers.Add("Content-Type", "text/xml")
                    Return client.UploadString("http://127.0.0.1:8081/", envelope)
                End Using
            Catch ex As WebException
                Thread.Sleep(200)
            End Try
        End While
        Return Nothing
    End Function

    ''' <summary>
    ''' Waits up to thirty seconds for condition to hold; whether it holds.
    ''' </summary>
    Public Shared Function WaitFor(ByVal condition As Func(Of Boolean)) As Boolean
        For i As Integer = 1 To 300
            If condition() Then Return True
            Thread.Sleep(100)
        Next
        Return False
    End Function

    ''' <summary>
    ''' The count of the window's clock (RunClock_Tick's static count, a tick a second), which goes up
    ''' as each tick ends.
    ''' </summary>
    Public Property ClockCount As Integer
        Get
            Return CInt(ClockCountField.GetValue(Form))
        End Get
        Set(ByVal ticks As Integer)
            OnWindow(Sub() ClockCountField.SetValue(Form, ticks))
        End Set
    End Property

    Private Shared ReadOnly ClockCountField As FieldInfo = GetType(MainForm).GetFields(BindingFlags.NonPublic Or BindingFlags.Instance).Single(Function(f) f.Name.EndsWith("$intTick") AndAlso f.FieldType Is GetType(Integer))

    ''' <summary>
    ''' Runs action on the window's thread, as the window's own events do.
    ''' </summary>
    Public Sub OnWindow(ByVal action As Action)
        Form.Invoke(action)
    End Sub

    ''' <summary>
    ''' Raises an event of a control, e.g. "OnClick", on the window's thread, as the user's action
    ''' does; the control need not be on a visible page.
    ''' </summary>
    Public Sub Raise(ByVal control As Object, ByVal onEvent As String, Optional ByVal args As EventArgs = Nothing)
        If args Is Nothing Then args = EventArgs.Empty
        OnWindow(Sub() control.GetType().GetMethod(onEvent, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {args.GetType()}, Nothing).Invoke(control, {args}))
    End Sub

    ''' <summary>
    ''' Runs action on the window's thread and answers, in order, the dialogs that it opens, each
    ''' answer going to the topmost dialog other than the one answered before: a string is typed
    ''' into an input box and confirmed, a DialogResult closes a message box, and an Action(Of Form)
    ''' does what the user does on any other dialog.
    ''' </summary>
    Public Sub OnWindowAnswering(ByVal action As Action, ParamArray answers() As Object)
        Dim running As IAsyncResult = Form.BeginInvoke(action)
        Dim answered As Form = Nothing
        Dim dialogs As New List(Of Form)
        For Each answer As Object In answers
            Dim dialog As Form = Nothing
            Dim deadline As Date = Now.AddSeconds(30)
            While dialog Is Nothing AndAlso Now < deadline
                Thread.Sleep(100)
                OnWindow(Sub() dialog = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f IsNot Form AndAlso f.Visible AndAlso f IsNot answered AndAlso CBool(shownRaised.GetValue(f))))
            End While
            Assert.True(dialog IsNot Nothing, "no dialog opened for the answer " & answer.ToString())
            OnWindow(Sub()
                         If TypeOf answer Is String Then
                             dialog.Controls.OfType(Of TextBox)().First().Text = answer
                             dialog.DialogResult = DialogResult.OK
                         ElseIf TypeOf answer Is DialogResult Then
                             dialog.DialogResult = answer
                         Else
                             CType(answer, Action(Of Form))(dialog)
                         End If
                     End Sub)
            answered = dialog
            dialogs.Add(dialog)
        Next
        If Not running.AsyncWaitHandle.WaitOne(60000) Then
            Dim open As String = ""
            OnWindow(Sub() open = String.Join(", ", Application.OpenForms.Cast(Of Form)().Select(Function(f) f.Text & ": " & String.Join(" ", f.Controls.Cast(Of Control)().Select(Function(c) c.Text)))))
            Assert.True(False, "the action did not end; open: " & open)
        End If
        Form.EndInvoke(running)
        ' A dialog left to the finalizer takes Mono down when the test domain unloads.
        OnWindow(Sub() dialogs.ForEach(Sub(dialog) dialog.Dispose()))
    End Sub

    ''' <summary>
    ''' Adds a player under the root server of the network and to its list of players, shows the
    ''' tree again and writes the player's INI file, as adding a player on the window does.
    ''' </summary>
    Public Function AddPlayer(ByVal name As String, ByVal address As String, Optional ByVal schedule As String = "", Optional ByVal eas As Boolean = False) As NetworkSubdivision
        Dim server As ServerProcess = ServerProcess.GetServerProcess()
        Dim player As New NetworkSubdivision With {.Name = name, .MachineID = server.mNetworkStructure.RootDivision.MachineID & "." & name, .Address = address}
        player.Player = New NetworkPlayer With {.Address = address}
        player.Schedule = New SubdivisionScheduleFile With {.FileName = schedule}
        player.EASSettings = New SubdivisionEASSettings With {.Available = If(eas, "1", "0")}
        OnWindow(Sub()
                     server.mNetworkStructure.RootDivision.Subdivisions.Add(player)
                     server.cllPlayers.Add(name)
                     server.LoadNetworkStructureInfo(Form.treeViewNetworkStructure, Form.ListViewGroups)
                     server.subCreatePlayerINI(player.MachineID)
                 End Sub)
        Return player
    End Function

    ''' <summary>
    ''' Takes a player that AddPlayer added off the network again.
    ''' </summary>
    Public Sub RemovePlayer(ByVal player As NetworkSubdivision)
        Dim server As ServerProcess = ServerProcess.GetServerProcess()
        OnWindow(Sub()
                     server.mNetworkStructure.RootDivision.Subdivisions.Remove(player)
                     server.cllPlayers.Remove(player.Name)
                     server.LoadNetworkStructureInfo(Form.treeViewNetworkStructure, Form.ListViewGroups)
                 End Sub)
    End Sub

    ''' <summary>
    ''' Closes the window as the user does. Mono posts the message that ends the window's loop to
    ''' the main window, and now and then that window is already gone: the loop then goes on. The
    ''' message is then posted again without a main window, so that the thread's own queue takes it.
    ''' </summary>
    Public Sub Close()
        If Form.IsDisposed Then Return
        Form.BeginInvoke(New Action(AddressOf Form.Close))
        Dim deadline As Date = Now.AddSeconds(30)
        While Not Form.IsDisposed AndAlso Now < deadline
            Thread.Sleep(100)
        End While
        Assert.True(Form.IsDisposed, "the window did not close")
        If mainEnded.WaitOne(3000) Then Return
        quitter.BeginInvoke(New Action(Sub()
                                           Dim loopThread As Type = GetType(Application).GetNestedType("MWFThread", BindingFlags.NonPublic)
                                           Dim current As Object = loopThread.GetProperty("Current", BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
                                           CType(loopThread.GetProperty("Context", BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(current), ApplicationContext).MainForm = Nothing
                                           Application.ExitThread()
                                       End Sub))
        Assert.True(mainEnded.WaitOne(10000), "the window's loop did not end")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Close()
    End Sub
End Class
