Imports System
Imports System.Threading
Imports System.Net
Imports System.IO
Imports System.Text
Imports System.Xml

Class AsynchronousHttpWebRequest

    Private BUFFER_SIZE As Integer = 1024
    Private DefaultTimeout As Integer = 2 * 60 * 1000  ' 2 minutes timeout
    Private _hostname As String = Nothing
    Private _username As String = Nothing
    Private _password As String = Nothing
    
	Private _sMessage As Message = Nothing

    ' Global ManualResetEvent instance that is passed to the callback procedure.
    Public Shared allDone As New ManualResetEvent(False)


    ' Constructors.
    Public Sub New(HostName As String, Username As String, Password As String)
        _hostname = HostName
        _Username = Username
        _password = Password
    End Sub
    Public Sub New(HostName As String, Username As String, Password As String, sMessage As Message)
        _hostname = HostName
        _Username = Username
        _password = Password
        _sMessage = sMessage
    End Sub

    ' HostName Property.
    Public Property HostName() As String
        Get
            Return _hostname
        End Get
        Set
            _hostname = value
        End Set
    End Property

    ' UserName Property.
    Public Property Username() As String
        Get
            Return _username
        End Get
        Set
            _username = value
        End Set
    End Property

    ' Password Property.
    Public Property Password() As String
        Get
            Return _password
        End Get
        Set
            _password = value
        End Set
    End Property

	' sMessage Property.
    Public Property sMessage() As Message
        Get
            Return _sMessage
        End Get
        Set
            _sMessage = value
        End Set
    End Property

    ' This method is passed to RegisterWaitForSingleObject as a WaitOrTimerCallback
    ' delegate. The runtime will pass an appropriate value for timedOut:
    ' true if a timeout occurred, false if the object was signaled.
    Private Shared Sub TimeoutCallback(state As Object, timedOut As Boolean)
        If timedOut Then
            Dim request As HttpWebRequest = CType(state, HttpWebRequest)
            If request IsNot Nothing Then
                request.Abort()
            End If
        End If
    End Sub

    ' This method is the entry point from the Main Class
    Public Sub Main()
            Try
                ' URI for the request
                Dim uri As String = Me.HostName

                Dim request As HttpWebRequest = CType(HttpWebRequest.Create(uri), HttpWebRequest)
                Dim messageXML As Message = Me.sMessage

                Dim soapMessage As New SoapMessage()
                soapMessage.MessageInfo = messageXML

                If request IsNot Nothing Then
                    ' Set the properties of the HttpWebRequest Object
                    request.ContentType = "text/xml; charset=""utf-8"""
                    request.Method = "POST"
                    request.Headers.Add("SOAPAction", """""")
                    ' Ready a StreamWriter to the outgoing Request
                    ' and write the request data to the stream.
                    Dim myHttpWebRequestStream As Stream = request.GetRequestStream()
                    Dim settings As New XmlWriterSettings()
                    settings.Indent = True
                    settings.IndentChars = "  "
                    Dim myXmlWriter As XmlWriter = XmlWriter.Create(myHttpWebRequestStream, settings)
                    soapMessage.WriteXml(myXmlWriter)
                    myXmlWriter.Close()
                    myHttpWebRequestStream.Close()
                End If

                ' Create an instance of the RequestState and assign the previous myHttpWebRequest
                ' object to its request field.
                Dim myRequestState As New RequestState()
                myRequestState.request = request

                Dim aw As New AsynchronousHttpWebRequest(Me.HostName, Me.Username, Me.Password)

                ' The event is shared by every request, so it is cleared for this one.
                allDone.Reset()

                ' Call Class as a parameter to RespCallBack
                Dim result As IAsyncResult = request.BeginGetResponse(New AsyncCallback(AddressOf RespCallback), myRequestState)

                ThreadPool.RegisterWaitForSingleObject(result.AsyncWaitHandle, New WaitOrTimerCallback(AddressOf TimeoutCallback), request, aw.DefaultTimeout, True)

                ' Holds the Main thread until event is signaled by the callback.
                allDone.WaitOne()

                ' Release the HttpWebResponse resource; a failed or aborted request has none.
                If myRequestState.response IsNot Nothing Then myRequestState.response.Close()

            Catch e As WebException
                Console.WriteLine(vbLf + "Main Exception raised!")
                Console.WriteLine(vbLf + "Message:{0}", e.Message)
                Console.WriteLine(vbLf + "Status:{0}", e.Status)
                Console.WriteLine("Press any key to continue..........")
            Catch e As Exception
                Console.WriteLine(vbLf + "Main Exception raised!")
                Console.WriteLine("Source :{0} ", e.Source)
                Console.WriteLine("Message :{0} ", e.Message)
                Console.WriteLine("Press any key to continue..........")
                Console.Read()
            End Try
        End Sub

    ' Respcallback Method.
    '   allDone Manual ensures that the Main thread will resume execution only after 
    '   the Web-Response has come back and the entire response has been
    '   received asynchronously in the ReadCallBack method.
    '
    Private Shared Sub RespCallback(asynchronousResult As IAsyncResult)
        Try
            ' State of request is asynchronous.
            Dim myRequestState As RequestState = CType(asynchronousResult.AsyncState, RequestState)
            Dim myHttpWebRequest As HttpWebRequest = myRequestState.request
            myRequestState.response = DirectCast(myHttpWebRequest.EndGetResponse(asynchronousResult), HttpWebResponse)

            ' Read the response into a Stream object.
            Dim responseStream As Stream = myRequestState.response.GetResponseStream()
            myRequestState.streamResponse = responseStream

            ' Begin the Reading of the contents of the HTML page and print it to the console.
            Dim asynchronousInputRead As IAsyncResult = responseStream.BeginRead(myRequestState.BufferRead, 0, 1024, AddressOf ReadCallBack, myRequestState)
            Return
        Catch e As WebException
            Console.WriteLine(vbLf + "RespCallback Exception raised!")
            Console.WriteLine(vbLf + "Message:{0}", e.Message)
            Console.WriteLine(vbLf + "Status:{0}", e.Status)
        End Try
        allDone.Set()
    End Sub

    Private Shared Sub ReadCallBack(asyncResult As IAsyncResult)
        Try
            Dim myRequestState As RequestState = CType(asyncResult.AsyncState, RequestState)
            Dim responseStream As Stream = myRequestState.streamResponse
            Dim read As Integer = responseStream.EndRead(asyncResult)
            ' Read the HTML page and then print it to the console. 
            If read > 0 Then
                myRequestState.requestData.Append(Encoding.ASCII.GetString(myRequestState.BufferRead, 0, read))
                Dim asynchronousResult As IAsyncResult = responseStream.BeginRead(myRequestState.BufferRead, 0, 1024, New AsyncCallback(AddressOf ReadCallBack), myRequestState)
                Return
            Else
                Console.WriteLine(vbLf + "The contents of the Html page are : ")
                If myRequestState.requestData.Length > 1 Then
                    Dim stringContent As String
                    stringContent = myRequestState.requestData.ToString()
                    Console.WriteLine(stringContent)
                End If
                Console.WriteLine("Press any key to continue..........")
                Console.ReadLine()
                responseStream.Close()
            End If

        Catch e As WebException
            Console.WriteLine(vbLf + "ReadCallBack Exception raised!")
            Console.WriteLine(vbLf + "Message:{0}", e.Message)
            Console.WriteLine(vbLf + "Status:{0}", e.Status)
        Catch e As IOException
            Console.WriteLine(vbLf + "ReadCallBack Exception raised!")
            Console.WriteLine(vbLf + "Message:{0}", e.Message)
        End Try
        allDone.Set()
    End Sub    ' ReadCallBack

End Class
