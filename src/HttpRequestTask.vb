Imports System
Imports System.IO
Imports System.Net
Imports System.Xml

Class HttpRequestTask
    Inherits Task

    Public Sub New(server As ServerProcess, earliest As DateTime, latest As DateTime, priorityType As PriorityType, priorityLevel As Integer, mustComplete As Boolean, parameter As HttpRequestTaskParameter)
        MyBase.New(server, earliest, latest, priorityType, priorityLevel, mustComplete, parameter)
    End Sub

	Public Overrides Function DoTask() As TaskResult
        If Parameter IsNot Nothing Then
            Dim taskParameter As HttpRequestTaskParameter = TryCast(Parameter, HttpRequestTaskParameter)
            If taskParameter IsNot Nothing Then
                Dim request As HttpListenerRequest = taskParameter.Context.Request
                Dim response As HttpListenerResponse = taskParameter.Context.Response

                ' Parse the body to a SoapMessage instance
                Dim readerSettings As New XmlReaderSettings()
                ' With no resolver set, the reader does not fetch external DTDs or entities that
                ' the request body names.
                readerSettings.XmlResolver = Nothing
                Dim reader As XmlReader = XmlReader.Create(request.InputStream, readerSettings)
                Dim requestMessage As New SoapMessage()
                Dim errMessage As ErrorMessage = Nothing
                Try
                    ' A malformed body is not rethrown; it becomes an error reply, and the checks
                    ' below still run on whatever MessageInfo holds.
                    requestMessage.ReadXml(reader)
                Catch ex As XmlException
                    errMessage = New ErrorMessage()
                    errMessage.Text = "XML Error (" & ex.Message & ")"
                End Try
                ' Only GetNetworkStructureMessage and GetServerStatusMessage requests are checked
                ' against the login file; every other kind goes to the server without a credential
                ' check.
                If TypeOf requestMessage.MessageInfo Is GetAuthenticateMessage Then
                ElseIf TypeOf requestMessage.MessageInfo Is GetNetworkStructureMessage Then
                    Dim strName As String = DirectCast(requestMessage.MessageInfo, GetNetworkStructureMessage).Username
                    Dim strHash As String = DirectCast(requestMessage.MessageInfo, GetNetworkStructureMessage).Hash
                    ' A missing hash short-circuits to failure without reading the login file, and
                    ' a failed check here replaces any earlier XML error text.
                    Dim blnResults As Boolean = strHash IsNot Nothing AndAlso blnVerified(strName, strHash, "status")
                    If blnResults = False Then
                        errMessage = New ErrorMessage()
                        errMessage.Text = "Username or Password incorrect"
                    End If
                ElseIf TypeOf requestMessage.MessageInfo Is GetFileInfoMessage Then
                ElseIf TypeOf requestMessage.MessageInfo Is GetServerStatusMessage Then
                    Dim strName As String = DirectCast(requestMessage.MessageInfo, GetServerStatusMessage).Username
                    Dim strHash As String = DirectCast(requestMessage.MessageInfo, GetServerStatusMessage).Hash
                    Dim blnResults As Boolean = strHash IsNot Nothing AndAlso blnVerified(strName, strHash, "status")
                    If blnResults = False Then
                        errMessage = New ErrorMessage()
                        errMessage.Text = "Username or Password incorrect"
                    End If
                ElseIf TypeOf requestMessage.MessageInfo Is SetNetworkStructureMessage Then
                End If
                ' The request body is finished with here; the server handler below receives only
                ' the parsed MessageInfo.
                reader.Close()
                request.InputStream.Close()

                ' Let the server handle the message
                Dim responseMessage As New SoapMessage()
                ' errMessage decides both what is sent and the task outcome: when one is set, the
                ' server is never consulted.
                If errMessage Is Nothing Then
                    responseMessage.MessageInfo = Me.Server.HandleMessage(requestMessage.MessageInfo)
                Else
                    responseMessage.MessageInfo = errMessage
                End If
                ' Write the response as the response message
                Dim settingsResults As New XmlWriterSettings()
                settingsResults.Indent = True
                settingsResults.IndentChars = "  "
                Dim xmlResultsWriter As XmlWriter = XmlWriter.Create(response.OutputStream)
                responseMessage.WriteXml(xmlResultsWriter)
                xmlResultsWriter.Close()
                ' Closing the output stream ends the listener response, so the reply has to be
                ' fully written before this point.
                response.OutputStream.Close()
                ' Success means the server handled the message; a parse or login failure still
                ' sends a reply but reports False.
                Result = New TaskResult(errMessage Is Nothing)
            Else
                ' A parameter of another type, or none at all, gets nothing read or written and
                ' fails the task.
                Result = New TaskResult(False)
            End If
        Else
            Result = New TaskResult(False)
        End If
        MarkAsCompleted()
        Return Result
    End Function
    ''' <summary>
    ''' Finds the user's stored password in Userlogin.ini under FolderWebData and decrypts it
    ''' through the shared TextToDecrypt and decrypted fields. It then joins strMD5_Encrypt of that
    ''' password with strMD5_Encrypt of strRandom, hashes the result with strSHA256_Encrypt, and
    ''' compares it with strHash.
    ''' </summary>
    Protected Shared Function blnVerified(strUser As String, strHash As String, strType As String) As Boolean
        Dim strININame As String
        Dim strINIValue As String
        Dim blnFound As Boolean = False
        Dim strMd5 As String
        Dim strSha256Hash As String
        Dim strFile As String
        Dim strTestLine As String
        Dim strPassword As String = String.Empty
        strFile = FolderWebData & "Userlogin.ini"
        If File.Exists(strFile) Then
            Using loginReader As New StreamReader(strFile)
                strTestLine = loginReader.ReadLine()
                ' Read until the end of the file.
                While strTestLine IsNot Nothing    ' While End of File has not been reached 
                    ' Lines without "=" are skipped. The key is the text before the first "=" and
                    ' the value the text after it, so "USERNAME=bob" gives "USERNAME" (Mid 1 to 8)
                    ' and "bob", and a value may itself contain "=".
                    If InStr(strTestLine, "=") > 0 Then
                        strININame = Mid(strTestLine, 1, InStr(strTestLine, "=") - 1)
                        strINIValue = Mid(strTestLine, InStr(strTestLine, "=") + 1)
                        ' Keys match regardless of case, but the USERNAME value must equal strUser
                        ' exactly.
                        Select Case UCase(strININame)
                            Case "USERNAME"
                                If strINIValue = strUser Then
                                    blnFound = True
                                End If
                            Case "USERPWD"
                                ' Once the user's USERNAME line has been seen, the first USERPWD
                                ' line after it is taken and reading stops; USERPWD lines before
                                ' it are ignored.
                                If blnFound Then
                                    strPassword = strINIValue
                                    Exit While
                                End If
                            Case Else
                        End Select
                    End If
                    strTestLine = loginReader.ReadLine()
                End While
            End Using
        End If
        ' A user who is not in the login file, or has no password there, is not verified.
        If strPassword = String.Empty Then Return False
        TextToDecrypt = strPassword
        decrypt()
        strPassword = decrypted
        ' If decryption leaves decrypted as Nothing, the user is not verified.
        If strPassword Is Nothing Then Return False
        strMd5 = strMD5_Encrypt(strRandom)
        strSha256Hash = strSHA256_Encrypt(strMD5_Encrypt(strPassword) & strMd5)
        ' Only the computed hash is lowercased, so a client hash sent in uppercase never matches.
        If strSha256Hash.ToLower = strHash Then
            Return True
        Else
            Return False
        End If

    End Function

End Class
