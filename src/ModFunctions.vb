' Gathers the program's shared helpers: the entry point, dated logging, FTP folder transfer, file
' and folder checks, XML, INI and registry reads, text-file reshaping, a grayscale filter, hashing
' and RSA text encryption. Main sets the CspParameters field before starting MainForm, and encrypt
' and decrypt build their RSA provider from that field, so both use the same machine-store key
' container. Most helpers report problems through SaveLog, which builds its path from FolderLogs
' set in ModVariables. encrypt and decrypt pass data through module fields: set TextToEncrypt or
' TextToDecrypt, call the method, then read encrypted or decrypted.
Imports System.Xml
Imports System.IO
Imports System.Text
Imports Microsoft.Win32
Imports System.Drawing.Imaging
Imports System.Security.Cryptography
Module ModFunctions
#Region "Global Functions - Shared Across Applications"


    <STAThread()>
    Public Sub Main()
        ' On Error Resume Next lets startup continue past any failing step, including the key
        ' container setup.
        On Error Resume Next
        ' The container is configured before the form runs because encrypt and decrypt read cp;
        ' UseMachineKeyStore keeps the named key pair in the machine store rather than the user's
        ' profile.
        cp.Flags = CspProviderFlags.UseMachineKeyStore
        cp.KeyContainerName = "CryptKeyCon"
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)
        ' Application.Run blocks until MainForm closes, so Main returns only when the program
        ' ends.
        Application.Run(New MainForm)
    End Sub

    ' Save log messages to logfile that is based on the system date
    Public Sub SaveLog(ByVal logMsg As String)
        On Error Resume Next
        ' Each call rebuilds FilePathLog from FolderLogs and DateString, so the log moves to a new
        ' file each day and any earlier value of FilePathLog is replaced.
        FilePathLog = FolderLogs & "\EIZ_Log_" & DateString & ".txt"
        SaveMessageToFile(FilePathLog, logMsg)
    End Sub

    ' Save log messages to custom logfile
    Public Sub SaveLog(ByVal logMsg As String, ByVal strLogfile As String)
        On Error Resume Next
        ' The text after the last dot is replaced by an underscore, the date and .txt, so
        ' Logs\Editor_Log.txt becomes Logs\Editor_Log_ followed by the date and .txt.
        strLogfile = GetBeforeTokenStr(strLogfile, ".") & "_" & DateString & ".txt"
        SaveMessageToFile(strLogfile, logMsg)
    End Sub

    Public Sub FTPUploadFolder(ByVal serverIP As String, ByVal localFolderName As String, ByVal destFolderName As String)
        On Error Resume Next
        Dim cFile As String(), uploader As FTPclient
        uploader = New FTPclient(serverIP, FTPUserID, FTPPassword)
        SaveLog("Upload folder: " & destFolderName)
        ' Directory.GetFiles lists only the top level of the local folder, so subfolders are not
        ' uploaded.
        cFile = Directory.GetFiles(localFolderName)
        ' The remote directory is created only when the target contains a slash.
        If (destFolderName.Contains("/")) Then
            uploader.FtpCreateDirectory(destFolderName)
        End If
        Dim f As String
        For Each f In cFile
            Dim cfinfo As System.IO.FileInfo = New System.IO.FileInfo(f)
            ' The remote name is destFolderName joined directly to the file name, so the target
            ' must end with a slash: /pub/ and a.txt give /pub/a.txt. Only uploads that return
            ' True are logged, and On Error Resume Next moves past a failing file.
            If uploader.Upload(f, destFolderName & cfinfo.Name, 100000) Then SaveLog("Upload file: " & cfinfo.Name)
        Next
    End Sub

    Public Sub FTPDownloadFolder(ByVal serverIP As String, ByVal sourceFolderName As String, ByVal localFolderName As String)
        On Error Resume Next
        Dim dir As FTPdirectory
        Dim sourceDir As FTPdirectory
        Dim client As FTPclient
        Dim theFI As FTPfileInfo
        client = New FTPclient(serverIP, FTPUserID, FTPPassword)
        SaveLog("Download folder: " & sourceFolderName)
        dir = client.ListDirectoryDetail(sourceFolderName)
        sourceDir = dir.GetFiles("")

        If (Not FileIO.FileSystem.DirectoryExists(localFolderName)) Then
            Directory.CreateDirectory(localFolderName)
        End If

        CreateFolder(localFolderName)

        For Each theFI In sourceDir
            ' Each listed entry must pass IsPlainFileName, so names with a path part, . or .. are
            ' logged as skipped and every download lands directly in localFolderName.
            If (IsPlainFileName(theFI.Filename)) Then
                client.Download(theFI, localFolderName & "\" & theFI.Filename, True)
                SaveLog("Download file: " & theFI.Filename)
            Else
                SaveLog("Skip file: " & theFI.Filename)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Runs a fixed sequence against one server: download a file, upload a file, rename and delete
    ''' the upload if it exists, print the root listing to the console, then download the plain
    ''' files of /pub/ into a local test folder. On Error Resume Next carries on past any failing
    ''' step.
    ''' </summary>
    Public Sub FTPClientFunctions()
        On Error Resume Next

        Dim dir As FTPdirectory
        Dim sourceDir As FTPdirectory
        Dim client As FTPclient
        Dim s As String
        Dim theFI As FTPfileInfo
        client = New FTPclient("192.168.1.156", "EIZServer", "FTP_PASSWORD")

        'Download file
        client.Download("/pub/ftpfile.bin", "C:\test\ftp\ftpfile.bin", True)

        'Upload file
        client.Upload("c:\test\ftp\upload.exe", "/pub/upload.exe", 100000)

        'Others
        Dim res As Boolean
        ' The rename and delete run only when the uploaded file is found on the server.
        If (client.FtpFileExists("/pub/upload.exe")) Then
            res = client.FtpRename("/pub/upload.exe", "/pub/newname.exe")
            res = client.FtpDelete("/pub/newname.exe")
        End If

        Dim names As List(Of String) = client.ListDirectory("/")
        Console.WriteLine("Directory listing of /")
        For Each s In names
            Console.WriteLine(s)
        Next

        dir = client.ListDirectoryDetail("/pub/")
        sourceDir = dir.GetFiles("")

        For Each theFI In sourceDir
            If (IsPlainFileName(theFI.Filename)) Then
                client.Download(theFI, "C:\test\ftp\" & theFI.Filename, True)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Accepts a name only if it is non-empty, is neither . nor .., and has no directory part. For
    ''' sub/x.txt, GetFileName gives x.txt, which differs from the input, so the result is False;
    ''' any exception from GetFileName also gives False.
    ''' </summary>
    Private Function IsPlainFileName(ByVal name As String) As Boolean
        Try
            Return Not String.IsNullOrEmpty(name) AndAlso name <> "." AndAlso name <> ".." AndAlso System.IO.Path.GetFileName(name) = name
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when it creates the folder; an existing folder reaches the end of the
    ''' function and yields the default False, as does any exception.
    ''' </summary>
    Public Function CreateFolder(ByVal path As String) As Boolean
        Try
            If Not System.IO.Directory.Exists(path) Then
                System.IO.Directory.CreateDirectory(path)
                Return True
            End If
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Directory.Delete without the recursive flag throws on a non-empty folder, which is caught as
    ''' False; a missing folder also gives False, so True means the folder was removed.
    ''' </summary>
    Public Function DeleteFolder(ByVal path As String) As Boolean
        Try
            If System.IO.Directory.Exists(path) Then
                System.IO.Directory.Delete(path)
                Return True
            End If
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Opens the file for reading with FileShare.None, which fails while any other handle is open.
    ''' Any failure is reported as in use, including a missing file or denied access.
    ''' </summary>
    Public Function blnIsFileInUse(ByVal strFilename As String) As Boolean
        Try
            Dim f As FileStream
            f = File.Open(strFilename, FileMode.Open, FileAccess.Read, FileShare.None)
            f.Close()
        Catch
            Return True
        End Try
        GC.Collect()
        Return False
    End Function

    ''' <summary>
    ''' Unlike blnIsFileInUse, a missing file gives False here. File.OpenRead shares read access
    ''' only, so the open fails and gives True when another handle is writing or denies reading; any
    ''' other exception also gives True.
    ''' </summary>
    Public Function blnIsFileOpen(ByVal strFilename As String) As Boolean
        Dim IsOpen As Boolean = False

        Try
            If Not File.Exists(strFilename) Then
                IsOpen = False
            Else
                Dim aFile As System.IO.FileStream
                aFile = File.OpenRead(strFilename)
                aFile.Close()
                IsOpen = False
            End If
        Catch
            IsOpen = True
        End Try

        Return IsOpen
    End Function

    ''' <summary>
    ''' Scans from the end for the last occurrence of checkToken, compared one character at a time,
    ''' and returns the text after it: a.b.txt with a dot gives txt. Without the token the whole
    ''' input is returned, and a runtime error jumps to L0, which returns an empty string.
    ''' </summary>
    Public Function GetAfterTokenStr(ByVal fileName As String, ByVal checkToken As String) As String
        On Error GoTo L0
        Dim position As Integer, rightStr As String
        If (InStr(fileName, checkToken) > 0) Then
            Dim fileLength As Integer = Len(fileName)
            For i As Integer = fileLength To 1 Step -1
                If (Mid(fileName, i, 1) = checkToken) Then
                    position = i + 1
                    Exit For
                End If
            Next
            rightStr = Mid(fileName, position)
            Return rightStr
        Else
            Return fileName
        End If
        Exit Function

L0:
        Return ""
    End Function

    ''' <summary>
    ''' Mirrors GetAfterTokenStr but returns the text before the last token: in a.b.txt the last dot
    ''' is at position 4, so position becomes 3 and the result is a.b. Without the token the input
    ''' comes back unchanged; a runtime error returns an empty string.
    ''' </summary>
    Public Function GetBeforeTokenStr(ByVal fileName As String, ByVal checkToken As String) As String
        On Error GoTo L0
        Dim position As Integer, leftStr As String
        If (InStr(fileName, checkToken) > 0) Then
            Dim fileLength As Integer = Len(fileName)
            For i As Integer = fileLength To 1 Step -1
                If (Mid(fileName, i, 1) = checkToken) Then
                    position = i - 1
                    Exit For
                End If
            Next

            leftStr = Mid(fileName, 1, position)
            Return leftStr
        Else
            Return fileName
        End If
        Exit Function

L0:
        Return ""
    End Function

    ''' <summary>
    ''' Creates the file first if needed, then appends one line prefixed with the current date and
    ''' time and a dash. Each call opens and closes the file, so a line is written out once the call
    ''' returns; On Error Resume Next hides failures such as a missing folder.
    ''' </summary>
    Public Sub SaveMessageToFile(ByVal filePath As String, ByVal sMsg As String)
        On Error Resume Next

        Dim sw As StreamWriter

        If (Not File.Exists(filePath)) Then
            sw = File.CreateText(filePath)
            sw.Flush()
            sw.Close()
        End If

        sw = File.AppendText(filePath)
        sw.WriteLine(Now() & " - " & sMsg)
        sw.Flush()
        sw.Close()

    End Sub

    ''' <summary>
    ''' Opens the XML file read-only and hands the reader to GetValueFromXml, with XmlResolver set
    ''' to Nothing so no external resources are resolved. Only FileNotFoundException is caught and
    ''' logged, giving an empty string; other exceptions reach the caller.
    ''' </summary>
    Public Function GetValueFromSettingFile(ByVal FileName As String, ByVal sectionName As String, ByVal itemName As String) As String
        Dim textRead As String = ""
        Dim reader As XmlReader
        Try
            Dim fs As FileStream = New FileStream(FileName, FileMode.Open, FileAccess.Read)
            Dim xmlReadInSecuritySetting As XmlReaderSettings = New XmlReaderSettings()
            xmlReadInSecuritySetting.XmlResolver = Nothing
            reader = XmlReader.Create(fs, xmlReadInSecuritySetting)
            If (reader IsNot Nothing) Then
                textRead = GetValueFromXml(reader, sectionName, itemName)
            End If
            fs.Close()
        Catch ex As IO.FileNotFoundException
            ModFunctions.SaveLog("An error occurred in GetValueFromSettingFile" & ex.Message)
        End Try
        Return textRead

    End Function

    ''' <summary>
    ''' The current element must be named sectionName. Its direct children are walked: each child
    ''' named itemName overwrites textRead, so the last match wins, and the others are skipped whole
    ''' with ReadOuterXml. A System element holding a Name child with text abc gives abc for section
    ''' System and item Name. A root with another name is consumed and gives an empty string.
    ''' Exceptions are logged and return whatever was read so far.
    ''' </summary>
    Public Function GetValueFromXml(ByVal xmlReader As XmlReader, ByVal sectionName As String, ByVal itemName As String) As String
        Dim textRead As String = ""
        Try
            If (xmlReader.MoveToContent() = XmlNodeType.Element AndAlso (xmlReader.LocalName = sectionName)) Then
                xmlReader.ReadStartElement()
                While xmlReader.MoveToContent() <> XmlNodeType.EndElement

                    If (xmlReader.NodeType = XmlNodeType.Element And (xmlReader.LocalName = itemName)) Then
                        textRead = xmlReader.ReadElementContentAsString()
                    Else
                        xmlReader.ReadOuterXml()
                    End If
                End While
                xmlReader.ReadEndElement()
            Else
                xmlReader.ReadOuterXml()
            End If
        Catch ex As Exception
            ModFunctions.SaveLog("An error occurred in GetValueFromXml " & ex.Message)
        End Try

        Return textRead

    End Function

    ''' <summary>
    ''' Any exception from IniFile is logged and leaves the result as String.Empty.
    ''' </summary>
    Public Function GetValueFromINIFile(ByVal strFileName As String, ByVal strSectionName As String, ByVal strItemName As String) As String
        Dim strValue As String = String.Empty
        Try
            Dim objIniFile As New IniFile(strFileName)
            strValue = objIniFile.IniReadValue(strSectionName, strItemName)
        Catch ex As Exception
            ModFunctions.SaveLog("An error occurred in GetValueFromINIFile: " & ex.Message)
        End Try
        Return strValue
    End Function

    ''' <summary>
    ''' Get the value from the registry
    ''' </summary>
    ''' <param name="Hive">Registry Hive</param>
    ''' <param name="Key">Registry Subkey</param>
    ''' <param name="ValueName">Keyname</param>
    ''' <returns>Keyvalue</returns>
    ''' <remarks>Does not check whether any of the input parameters are Nothing</remarks>
    Public Function subGetRegValue(ByVal Hive As RegistryHive, ByVal Key As String, ByVal ValueName As String) As String

        Dim BaseRegistryKey As RegistryKey
        Dim SubKeyRef As RegistryKey
        Dim KeyVal As String
        Select Case Hive
            Case RegistryHive.ClassesRoot
                BaseRegistryKey = Registry.ClassesRoot
            Case RegistryHive.CurrentConfig
                BaseRegistryKey = Registry.CurrentConfig
            Case RegistryHive.CurrentUser
                BaseRegistryKey = Registry.CurrentUser
            Case RegistryHive.DynData
                BaseRegistryKey = Registry.DynData
            Case RegistryHive.LocalMachine
                BaseRegistryKey = Registry.LocalMachine
            Case RegistryHive.PerformanceData
                BaseRegistryKey = Registry.PerformanceData
            Case RegistryHive.Users
                BaseRegistryKey = Registry.Users
        End Select

        Try
            ' OpenSubKey with only a name opens the key read-only. A missing subkey gives Nothing,
            ' so KeyVal stays Nothing; any exception shows a message box and also returns Nothing.
            SubKeyRef = BaseRegistryKey.OpenSubKey(Key)

            If Not SubKeyRef Is Nothing Then
                ' A value that the key lacks gives Nothing.
                KeyVal = CStr(SubKeyRef.GetValue(ValueName))
                SubKeyRef.Close()
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message, "Error Accessing Registry")
        End Try


        ' Callers that compare the result with an empty string also match Nothing, since Visual
        ' Basic treats Nothing as equal to an empty string in string comparison.
        Return KeyVal
    End Function


    Public Function subCheckIllegalChars(ByVal nametext As String) As Boolean
        '************************************************************
        'Purpose :  Makes sure user did not enter illegal chars
        '************************************************************
        Dim illegalchars(25) As Char
        Dim length, index As Integer
        Dim checkname As Boolean
        illegalchars(0) = "*"c
        illegalchars(1) = "|"c
        illegalchars(2) = "="c
        illegalchars(3) = " "c
        illegalchars(4) = ","c
        illegalchars(5) = "\"c
        illegalchars(6) = """"c
        illegalchars(7) = "<"c
        illegalchars(8) = ">"c
        illegalchars(9) = "["c
        illegalchars(10) = "]"c
        illegalchars(11) = "{"c
        illegalchars(12) = "}"c
        illegalchars(13) = "`"c
        illegalchars(14) = "'"c
        illegalchars(15) = ";"c
        illegalchars(16) = ":"c
        illegalchars(17) = "("c
        illegalchars(18) = ")"c
        illegalchars(19) = "@"c
        illegalchars(20) = "&"c
        illegalchars(21) = "$"c
        illegalchars(22) = "#"c
        illegalchars(23) = "%"c
        illegalchars(24) = "?"c
        illegalchars(25) = "^"c
        length = nametext.Length
        checkname = False
        ' IndexOfAny finds the first of the 26 listed characters, space included. True means the
        ' text is rejected after the message box, so my name returns True and myname returns
        ' False.
        index = nametext.IndexOfAny(illegalchars)
        If index > -1 Then
            MessageBox.Show("The textbox cannot contain illegal characters")
            checkname = True
        End If
        Return checkname
    End Function

    ''' <summary>
    ''' Remove empty lines in a file, keep other data unchanged
    ''' </summary>
    ''' <param name="strFilename">Filename for which empty lines should
    ''' be removed</param>
    Public Sub subRemoveEmptyLines(ByVal strFilename As String)
        ' Path.GetTempFileName creates an empty temporary file, which is filled and then copied
        ' over the original.
        Dim tempFilename As String = System.IO.Path.GetTempFileName

        Try
            ' Read all lines from original file and
            ' write non-empty lines to temp file.
            Using reader As New IO.StreamReader(strFilename)
                Using writer As New IO.StreamWriter(tempFilename)
                    Dim line = reader.ReadLine
                    While Not line Is Nothing
                        ' Only zero-length lines are dropped; a line holding only spaces is kept,
                        ' and every kept line is rewritten with the writer's line ending.
                        If (line.Length > 0) Then
                            ' Write non-empty lines.
                            writer.WriteLine(line)
                        End If
                        line = reader.ReadLine
                    End While
                End Using
            End Using

            ' Copy temp file to original file, overwrite original file.
            Dim fi As New IO.FileInfo(tempFilename)
            ' The copy runs only after both Using blocks have closed their streams, and the
            ' temporary file is deleted afterwards. An exception while reading or writing is
            ' logged and leaves the original file as it was.
            fi.CopyTo(strFilename, True)
            fi.Delete()

        Catch ex As Exception
            ModFunctions.SaveLog("An error has occurred in subRemoveEmptyLines " & ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Add empty line before each [Section] line, keep other data unchanged,
    ''' no empty line before first [Section] line
    ''' </summary>
    ''' <param name="strFilename">Filename for which empty lines should
    ''' be added</param>
    ''' <param name="strEndOfSection">The last line of each section starts with this string</param>
    Public Sub subAddEmptyLines(ByVal strFilename As String, ByVal strEndOfSection As String)
        Dim tempFilename As String = System.IO.Path.GetTempFileName
        Dim blnEmptyLine As Boolean

        Try
            ' Read all lines from original file and
            ' write lines to temp file.
            Using reader As New IO.StreamReader(strFilename)
                Using writer As New IO.StreamWriter(tempFilename)
                    Dim line = reader.ReadLine
                    While Not line Is Nothing
                        ' A flag set by one line puts the blank line before the following line, so
                        ' the file never ends with an added blank. With strEndOfSection end, the
                        ' lines [A], x, end, [B] become [A], x, end, a blank line, [B].
                        If (blnEmptyLine) Then
                            ' Write empty line after [Section] line
                            writer.WriteLine()
                            blnEmptyLine = False
                        End If

                        ' StartsWith is case-sensitive, so the marker must match the case used in
                        ' the file.
                        If (line.StartsWith(strEndOfSection)) Then
                            ' Add empty line before next [Section] line
                            ' (not before first [Section] line)
                            blnEmptyLine = True
                        End If
                        writer.WriteLine(line)
                        line = reader.ReadLine
                    End While
                End Using
            End Using

            ' Copy temp file to original file, overwrite original file.
            Dim fi As New IO.FileInfo(tempFilename)
            fi.CopyTo(strFilename, True)
            fi.Delete()

        Catch ex As Exception
            ModFunctions.SaveLog("An error has occurred in subAddEmptyLines " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Draws img into a new bitmap of the same size through a color matrix; img is left unchanged
    ''' and the caller owns the returned bitmap.
    ''' </summary>
    Public Function subGetGrayScaleImage(ByVal img As Image) As Bitmap
        Dim bmp As New Bitmap(img.Width, img.Height)
        Dim gr As Graphics = Graphics.FromImage(bmp)

        '  create an image attributes object
        Dim attributes As New ImageAttributes()

        '  create a ColorMatrix object and fill data to this object
        Dim cm As New ColorMatrix(New [Single]()() {New [Single]() {0.299, 0.299, 0.299, 0, 0},
                                                       New [Single]() {0.588, 0.588, 0.588, 0, 0},
                                                       New [Single]() {0.111, 0.111, 0.111, 0, 0},
                                                       New [Single]() {0, 0, 0, 1, 0},
                                                       New [Single]() {0, 0, 0, 0, 1}})
        ' Each output red, green and blue equals 0.299 R plus 0.588 G plus 0.111 B, and alpha
        ' passes through. Pure red 255 gives about 76 in all three channels; white gives about
        ' 254, since the weights add up to 0.998.
        attributes.SetColorMatrix(cm)

        '  draw the image using the ImageAttributes object
        gr.DrawImage(img, New Rectangle(0, 0, img.Width, img.Height), 0, 0, img.Width, img.Height, _
            GraphicsUnit.Pixel, attributes)
        gr.Dispose()
        attributes.Dispose()

        Return bmp
    End Function

#Region "Encryption"
    ''' <summary>
    ''' Hashes the Encoding.Default bytes of the text and returns 32 lowercase hex characters, two
    ''' per byte of the 16-byte MD5 digest.
    ''' </summary>
    Public Function strMD5_Encrypt(ByVal strToHash As String) As String
        Dim md5Obj As New Security.Cryptography.MD5CryptoServiceProvider()
        Dim bytesToHash() As Byte = System.Text.Encoding.Default.GetBytes(strToHash)
        bytesToHash = md5Obj.ComputeHash(bytesToHash)
        Dim sb As New System.Text.StringBuilder()
        For i As Integer = 0 To bytesToHash.Length - 1
            sb.Append(bytesToHash(i).ToString("x2"))
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Uses ASCII bytes, so any non-ASCII character becomes a question mark before hashing, and
    ''' returns 64 uppercase hex characters rather than lowercase as in strMD5_Encrypt. Right with a
    ''' leading 0 pads one-digit values: byte 10 gives Hex A and then 0A.
    ''' </summary>
    Public Function strSHA256_Encrypt(ByVal strToHash As String) As String
        Dim sha As New SHA256Managed
        Dim b As Byte() = sha.ComputeHash((New ASCIIEncoding).GetBytes(strToHash))
        Dim tmp As StringBuilder = New StringBuilder(b.Length * 2)
        For i As Integer = 0 To b.Length - 1
            tmp.Append(Right("0" & Hex(b(i)), 2))
        Next
        Return tmp.ToString()
    End Function

    ''' <summary>
    ''' The path starts at the document, so the SOAP Envelope must be the root element, and the two
    ''' prefixes are bound through the namespace manager. If the status element is missing,
    ''' SelectSingleNode gives Nothing and reading InnerText throws to the caller; XmlResolver is
    ''' Nothing, so no external resources are loaded.
    ''' </summary>
    Public Function ParseChallenge(ByVal xml As String) As String
        Dim doc As New XmlDocument()
        doc.XmlResolver = Nothing
        doc.LoadXml(xml)

        Dim ChallengeXmlPath As String = "SOAP:Envelope/SOAP:Body/GARVATRO:authenticate_response/GARVATRO:status"
        Dim namespaces As New XmlNamespaceManager(doc.NameTable)
        namespaces.AddNamespace("SOAP", "http://schemas.xmlsoap.org/soap/envelope/")
        namespaces.AddNamespace("GARVATRO", "http://www.dalrenor.com")
        Dim ChallengeString As String = doc.SelectSingleNode(ChallengeXmlPath, namespaces).InnerText
        Return ChallengeString
    End Function


    Private encoder As New System.Text.UTF8Encoding
    ''' <summary>
    ''' Shared by encrypt and decrypt; Main fills in the flags and container name, so each new
    ''' provider opens the same persisted key pair.
    ''' </summary>
    Private cp As New System.Security.Cryptography.CspParameters()
    ''' <summary>
    ''' These fields carry each call's input and output, so overlapping calls overwrite each other's
    ''' values.
    ''' </summary>
    Private textbytes, encryptedtextbytes As Byte()
    Public TextToDecrypt, TextToEncrypt As String
    Public decrypted As String
    Public encrypted As String

    ''' <summary>
    ''' The second argument True selects OAEP padding, which decrypt uses as well. Input too long
    ''' for the key makes Encrypt throw, and nothing here catches it; the Base64 text of the result
    ''' goes to encrypted.
    ''' </summary>
    Public Sub encrypt()
        Dim rsa As New System.Security.Cryptography.RSACryptoServiceProvider(cp)
        textbytes = encoder.GetBytes(TextToEncrypt)
        encryptedtextbytes = rsa.Encrypt(textbytes, True)
        encrypted = System.Convert.ToBase64String(encryptedtextbytes)
    End Sub

    Public Sub decrypt()
        Dim rsa As New System.Security.Cryptography.RSACryptoServiceProvider(cp)
        ' Any failure, such as bad Base64 or a different key, leaves decrypted Nothing.
        Try
            encryptedtextbytes = System.Convert.FromBase64String(TextToDecrypt)
            ' OAEP here must match the padding used by encrypt for the bytes to decrypt.
            textbytes = rsa.Decrypt(encryptedtextbytes, True)
            decrypted = encoder.GetString(textbytes)
        Catch e As Exception
            decrypted = Nothing
        End Try
    End Sub


#End Region
#End Region

End Module
