Imports System.Net
Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The program started as its Main starts it, on a thread of its own, with the test's working
''' folder as its startup folder; Close closes its window as a user does.
''' </summary>
Friend Class RunningProgram
    Public ReadOnly Form As MainForm
    Private ReadOnly mainThread As Thread

    Public Sub New()
        GetType(ServerProcess).GetField("_thisInstance", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, Nothing)
        mainThread = New Thread(AddressOf ModFunctions.Main)
        mainThread.SetApartmentState(ApartmentState.STA)
        mainThread.IsBackground = True
        mainThread.Start()
        Dim deadline As Date = Now.AddSeconds(60)
        While Now < deadline AndAlso Form Is Nothing
            If Application.OpenForms.Count > 0 AndAlso Application.OpenForms(0).IsHandleCreated Then Form = TryCast(Application.OpenForms(0), MainForm)
            Thread.Sleep(100)
        End While
        Assert.NotNull(Form)
        Assert.NotNull(Post("<GARVATRO:authenticate xmlns:GARVATRO=""http://www.dalrenor.com""/>"))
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
    ''' Runs action on the window's thread, as the window's own events do.
    ''' </summary>
    Public Sub OnWindow(ByVal action As Action)
        Form.Invoke(action)
    End Sub

    Public Sub Close()
        Form.BeginInvoke(New Action(AddressOf Form.Close))
        Assert.True(mainThread.Join(60000), "the program did not end")
    End Sub
End Class
