' Loads email and event settings from text files in the settings folder, lists the files of five
' working folders, and shows log, progress and network-tree information on the form. It also
' drives a serial port and a polling timer that pass EAS data on to the divisions.
' InitializeFormControls does the one-time setup: it fills the file lists, sizes the log columns,
' places the property grid splitter, loads event names, sets serial defaults and starts the clock.
' The background server worker reports to ProgressChanged on the UI thread, which logs each report
' and reloads the network tree when the structure changes. Closing the form saves the structure
' and settings, closes the port, stops both timers and cancels the worker, waiting for it to
' finish.
Imports System.IO
Imports System.ComponentModel
Imports System.Threading
Imports System.Xml
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports System.Reflection

Partial Public Class MainForm
    Inherits Form

    ''' <summary>
    ''' Reads EmailInfo.txt as KEY=value lines and copies the values into the email text boxes, the
    ''' authentication check box and the SMTP fields; keys that match no case are ignored.
    ''' </summary>
    Private Sub EmailInfoFile()
        Dim strData As String
        Dim strDesc As String
        Dim strFile As String
        Dim blnHas As Boolean
        Dim sr As StreamReader
        Dim strLine As String
        strFile = FolderSettings & "\EmailInfo.txt"
        ' Under On Error Resume Next any failing statement is skipped and the next one runs, so
        ' one bad value, such as a non-numeric port, leaves only that setting unchanged.
        On Error Resume Next
        If File.Exists(FolderSettings) = False Then
        End If
        If Not File.Exists(strFile) Then
        Else
            sr = File.OpenText(strFile)
            strLine = sr.ReadLine()
            blnHas = False
            ' ReadLine returns Nothing at end of file, which ends the loop; an empty file reads
            ' nothing.
            Do Until strLine Is Nothing
                If InStr(strLine, "=") > 0 Then
                    ' The key is the text before the first "=", and the value is everything after
                    ' it, including any further "=" signs. For example, "SUBJECT=a=b" gives the
                    ' key "SUBJECT" and the value "a=b".
                    strDesc = Mid(strLine, 1, InStr(strLine, "=") - 1)
                    strData = Mid(strLine, InStr(strLine, "=") + 1)
                    ' UCase makes the key match case-insensitive, but spaces are not trimmed, so
                    ' "FROM = x" gives the key "FROM ", which matches no case.
                    Select Case UCase(strDesc)
                        Case "FROM"
                            ' An empty value leaves the control's current text as it is, here and
                            ' in every case below.
                            If strData <> "" Then
                                blnHas = True
                                txtFrom.Text = strData
                            End If
                        Case "TO"
                            If strData <> "" Then
                                blnHas = True
                                txtTo.Text = strData
                            End If
                        Case "SMTP"
                            If strData <> "" Then
                                blnHas = True
                                txtServer.Text = strData
                            End If
                        Case "SUBJECT"
                            If strData <> "" Then
                                blnHas = True
                                txtSubject.Text = strData
                            End If
                        Case "MESSAGE"
                            If strData <> "" Then
                                blnHas = True
                                txtBody.Text = strData
                            End If
                        Case "SMTP AUTHENTICATION"
                            If strData <> "" Then
                                blnHas = True
                                blnAuthentication = strData
                                ' Checked takes a Boolean, so the value text must convert to one,
                                ' as "True" or "False" do; other text raises an error that is
                                ' skipped.
                                chkAuthentication.Checked = blnAuthentication
                            End If
                        Case "SMTP DATA1"
                            If strData <> "" Then
                                blnHas = True
                                strUsername = strData
                            End If
                        Case "SMTP DATA2"
                            If strData <> "" Then
                                blnHas = True
                                strPassword = strData
                            End If
                        Case "SMTP DATA3"
                            If strData <> "" Then
                                blnHas = True
                                ' CInt fails on non-numeric text such as "abc", so the assignment
                                ' is skipped and intPort keeps its earlier value.
                                intPort = CInt(strData)
                            End If
                        Case "SMTP DATA4"
                            If strData <> "" Then
                                blnHas = True
                                blnSSL = strData
                            End If
                    End Select
                End If
                strLine = sr.ReadLine()
            Loop
            sr.Close()
        End If
    End Sub

    Private Sub serverBGWorker_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs) Handles serverBGWorker.DoWork
        ' The sender is the BackgroundWorker that raised DoWork. Passing it and e lets Run report
        ' back through ProgressChanged and set the result.
        mainServerProcess.Run(TryCast(sender, BackgroundWorker), e)
    End Sub

    ''' <summary>
    ''' Runs the form's one-time setup in order: file lists, log columns, the email spinner, the
    ''' grid splitter, event names, serial defaults, then the clock and the users.
    ''' </summary>
    Private Sub InitializeFormControls()
        ' Any failing step here is skipped and setup goes on with the next one.
        On Error Resume Next
        SaveLog("InitializeFormControls")
        UpdateFileLists()

        ListViewProcess.Columns.Add("Time", 150, HorizontalAlignment.Left)
        ' The message column fills the rest of the list width. For example, a 600-pixel list gets
        ' a 600 - (150 + 4) = 446-pixel column.
        ListViewProcess.Columns.Add("Process Message", ListViewProcess.Width - (ListViewProcess.Columns(0).Width + 4), HorizontalAlignment.Left)
        ListViewLog.Columns.Add("Time", 150, HorizontalAlignment.Left)
        ListViewLog.Columns.Add("Daily Update Log", ListViewLog.Width - (ListViewLog.Columns(0).Width + 4), HorizontalAlignment.Left)
        ListViewPlayer.Columns.Add("Time", 150, HorizontalAlignment.Left)
        ListViewPlayer.Columns.Add("Continuous Update Log", ListViewPlayer.Width - (ListViewPlayer.Columns(0).Width + 4), HorizontalAlignment.Left)

        ' If ResponseOverdueTime is outside the spinner's Minimum..Maximum, setting Value throws
        ' and the spinner keeps its default.
        updnEmail.Value = mainServerProcess.mNetworkStructure.RootDivision.ResponseOverdueTime

        ''set property grid's splitter
        Dim propGridType As Type = Me.propPlayer.GetType()
        ' PropertyGrid exposes no public way to move its splitter, so reflection reaches the
        ' non-public gridView field and its MoveSplitterTo method. If either is missing, the later
        ' lines fail and are skipped.
        Dim gridViewField As FieldInfo = propGridType.GetField("gridView", BindingFlags.Instance Or BindingFlags.NonPublic)
        Dim gridView As Object = gridViewField.GetValue(Me.propPlayer)
        Dim gridViewType As Type = gridView.GetType()
        Dim moveSplitterMethod As MethodInfo = gridViewType.GetMethod("MoveSplitterTo", BindingFlags.Instance Or BindingFlags.NonPublic)
        ' Places the splitter at 40% of the grid width; a 300-pixel grid gives CInt(120.0) = 120.
        Dim x As Integer = CInt(Me.propPlayer.Width * 0.4)
        moveSplitterMethod.Invoke(gridView, New Object() {x})

        DataFile()

        ''initial serial port setting
        InitialSerialPortSettings()


        ' The clock starts only after the controls and lists are filled.
        RunClock.Enabled = True

        subAddUsers()

    End Sub

    ''' <summary>
    ''' Adds every key name found after the [EVENTS] header in MXEASSettings.INI to lstEASEvents. It
    ''' returns quietly if the file does not exist.
    ''' </summary>
    Private Sub DataFile()
        'Check to see if EAS events exist, if yes load events to combo box
        Dim strData As String
        Dim strDesc As String
        Dim strFile As String
        Dim blnHas As Boolean
        Dim sr As StreamReader
        Dim strLine As String
        strFile = FolderSettings & "\MXEASSettings.INI"
        On Error Resume Next
        If File.Exists(strFile) Then
            'Exists do nothing
        Else
            'Can not find file so exit this function
            Exit Sub
        End If
        sr = File.OpenText(strFile)
        strLine = sr.ReadLine()
        blnHas = False
        ' The first line is tested here because the loop tests only the lines it reads at its end.
        If Trim(strLine) = "[EVENTS]" Then blnHas = True
        ' Trim(Nothing) gives an empty string in Visual Basic, so an empty file does not fail the
        ' header test, and the loop does not run.
        Do Until strLine Is Nothing
            If InStr(strLine, "=") > 0 Then
                ' Keys before the header are skipped. Once the header is seen, blnHas stays True,
                ' so keys in any later sections are added as well.
                If blnHas = True Then
                    strDesc = Mid(strLine, 1, InStr(strLine, "=") - 1)
                    If strDesc <> "" Then
                        ' Duplicate keys are added again; the list keeps no check for names
                        ' already present.
                        lstEASEvents.Items.Add(strDesc)
                    End If
                End If
            End If
            strLine = sr.ReadLine()
            If Trim(strLine) = "[EVENTS]" Then blnHas = True
        Loop
        sr.Close()
    End Sub

    ''' <summary>
    ''' Saves state and shuts down the port, the timers and the worker before the form closes.
    ''' Errors are skipped so the close always gets to the cancel step.
    ''' </summary>
    Private Sub MainForm_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        On Error Resume Next

        mainServerProcess.SaveNetworkStructureFile(FilePathNetworkStructure)
        ' DoEvents between the saves lets pending window messages, such as worker reports, run
        ' before the next step.
        Application.DoEvents()
        SaveSettingXMLFile()
        Application.DoEvents()

        'send final status message to Player before disconnecting
        mainServerProcess.UpdateEIZPlayerInfo()
        ''close serial port
        If SerialPort1.IsOpen = True Then
            ' The final status is sent before the port is closed. Closing is skipped when the port
            ' was never opened.
            SerialPort1.Close()
        End If
        SerialTimer.Enabled = False
        RunClock.Enabled = False

        ' CancelAsync throws unless the worker supports cancellation; under On Error Resume Next
        ' that error is skipped.
        serverBGWorker.CancelAsync()

        ' Pumping messages lets ProgressChanged and RunWorkerCompleted run on this UI thread while
        ' waiting. The loop ends once the worker stops or the pending cancel flag clears.
        While serverBGWorker.IsBusy AndAlso serverBGWorker.CancellationPending
            Application.DoEvents()
        End While

        ' If the worker is still busy, the close is cancelled and the form stays open.
        e.Cancel = serverBGWorker.IsBusy

    End Sub

    Private Sub serverBGWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles serverBGWorker.RunWorkerCompleted
        ' Exits when the worker ends on its own. A worker cancelled by MainForm_FormClosing ends
        ' while that close is under way, which then ends the program itself; closing again from
        ' inside it would leave the message loop running.
        If Not e.Cancelled Then Application.Exit()
    End Sub

    Private Sub ButtonUpdateList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonUpdateList.Click
        UpdateFileLists()
    End Sub

    ''' <summary>
    ''' Refreshes the five folder views, and each call also rewrites that folder's listing file
    ''' under FolderLists.
    ''' </summary>
    Private Sub UpdateFileLists()
        'Update Tasks
        listFilesOfDirectory(FolderMedia, LblMedia, ListViewMedia)
        listFilesOfDirectory(FolderSets, LblSet, ListViewSet)
        listFilesOfDirectory(FolderSchedules, LblSche, ListViewSche)
        listFilesOfDirectory(FolderTemplates, LblTmpl, ListViewTmpl)
        listFilesOfDirectory(FolderSettings, LblSetting, ListViewSetting)
    End Sub

    ''' <summary>
    ''' Rebuilds a ListView from the top-level files of targetDirectory, numbering them from 1. It
    ''' also writes one "name * size * date" line per file to a text file in FolderLists. Errors are
    ''' skipped.
    ''' </summary>
    Public Sub listFilesOfDirectory(ByVal targetDirectory As String, ByRef folderLabel As Label, ByRef fileListview As ListView)
        On Error Resume Next
        ShowProgressMessage("Update file list-" & targetDirectory)
        SaveLog("Update file list-" & targetDirectory, strEditorLog)

        ' Clear removes columns as well as items, so the four columns are added again on every
        ' call.
        fileListview.Clear()
        fileListview.View = View.Details
        fileListview.LabelEdit = False
        fileListview.AllowColumnReorder = True
        fileListview.CheckBoxes = False
        fileListview.FullRowSelect = True
        fileListview.GridLines = True

        fileListview.Columns.Add("No.", 50, HorizontalAlignment.Center)
        fileListview.Columns.Add("File Name", 200, HorizontalAlignment.Left)
        fileListview.Columns.Add("File Size", 100, HorizontalAlignment.Left)
        fileListview.Columns.Add("Date Modified", 140, HorizontalAlignment.Left)

        folderLabel.Text = targetDirectory & ": "

        Dim itemString As String

        Dim fileItem As ListViewItem

        ' The listing file name comes from what GetAfterTokenStr returns for targetDirectory and
        ' "\", plus ".txt".
        Dim filePath As String = FolderLists & "\" & GetAfterTokenStr(targetDirectory, "\") & ".txt"
        ' This StreamWriter constructor overwrites any existing file, so each listing reflects
        ' only the latest scan.
        Dim fileWriter As StreamWriter = New StreamWriter(filePath)

        Dim fileWriterItem As String

        ' Create an array of subitems.
        Dim subItems(4) As String
        Dim intMediaCountNo As Integer = 1

        ' GetFiles returns only files directly in the folder; subfolders and their files are not
        ' listed.
        Dim filePaths = Directory.GetFiles(targetDirectory)
        For Each filePath In filePaths

            'Get file information
            Dim theFileInfo As New FileInfo(filePath)

            'Create Listview items
            subItems(0) = intMediaCountNo
            subItems(1) = theFileInfo.Name
            ' Sizes are whole kilobytes: 5000 bytes gives 4.88, shown as "5 KB", and a 300-byte
            ' file shows "0 KB".
            subItems(2) = Format(theFileInfo.Length / 1024, "#,##0") & " KB"
            subItems(3) = theFileInfo.LastWriteTime

            fileItem = New ListViewItem(subItems)

            fileListview.Items.Add(fileItem)
            intMediaCountNo = intMediaCountNo + 1

            ' The " * " separator is the field delimiter of the listing file; names are written as
            ' they are.
            fileWriterItem = subItems(1) & " * " & subItems(2) & " * " & subItems(3)
            fileWriter.WriteLine(fileWriterItem)
        Next

        'Close the filewriter object
        fileWriter.Close()
    End Sub

    Private Sub ButtonWriteXML_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonWriteXML.Click
        mainServerProcess.SaveNetworkStructureFile("NetworkStructure_new.xml")
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        mainServerProcess.SaveMsgXMLFile("playerMsg.xml")
    End Sub

    ''' <summary>
    ''' Adds a timestamped row to the process list, coloured red when the text contains "Error"
    ''' (case-sensitive). It can be called from any thread through SetProgress.
    ''' </summary>
    Private Sub ShowProgressMessage(ByVal msgStr As String)
        Dim currentUnit As ListViewItem

        Dim subItems(2) As String

        ' Now becomes text in the culture's default date format, unlike the fixed format used by
        ' the two log panes.
        subItems(0) = Now
        subItems(1) = msgStr
        currentUnit = New ListViewItem(subItems)

        If msgStr.Contains("Error") Then
            currentUnit.ForeColor = Color.Red
        End If

        Try
            SetProgress(currentUnit)
            ' DoEvents repaints the list at once, so messages show during long UI-thread work.
            Application.DoEvents()
        Catch ex As Exception
            ' A failure to add the row is only logged and never reaches the caller.
            SaveLog("Unable to write message to Listview control: " & ex.Message)
        End Try


    End Sub

    Private Delegate Sub delSetProgress(ByVal newValue As ListViewItem)

    'Listviewitem object changes property of the UI. Must be run in cross thread safe way.
    Private Sub SetProgress(ByVal newValue As ListViewItem)
        ' On a non-UI thread, Invoke re-enters this method on the UI thread and blocks until the
        ' row is added.
        If Me.ListViewProcess.InvokeRequired Then
            Dim d As New delSetProgress(AddressOf SetProgress)
            Me.ListViewProcess.Invoke(d, New Object() {newValue})
        Else
            Me.ListViewProcess.Items.Add(newValue)
        End If
    End Sub

    Public Sub ShowLogMessage(ByVal msgStr As String)
        Dim currentUnit As ListViewItem

        Dim subItems(2) As String

        ' The fixed format uses a 12-hour clock with AM/PM. This pane and the player pane add rows
        ' with no InvokeRequired check, so callers must be on the UI thread.
        subItems(0) = Format(Now, "MM/dd/yyyy hh:mm:ss tt")
        subItems(1) = msgStr
        currentUnit = New ListViewItem(subItems)

        ListViewLog.Items.Add(currentUnit)
    End Sub

    Public Sub ShowPlayerLogMessage(ByVal msgStr As String)
        Dim currentUnit As ListViewItem

        Dim subItems(2) As String

        subItems(0) = Format(Now, "MM/dd/yyyy hh:mm:ss tt")
        subItems(1) = msgStr
        currentUnit = New ListViewItem(subItems)

        ListViewPlayer.Items.Add(currentUnit)
    End Sub

    ''' <summary>
    ''' Runs on the UI thread for each worker report and picks an action by the type of UserState.
    ''' The first matching branch wins; unmatched types are ignored.
    ''' </summary>
    Private Sub serverBGWorker_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles serverBGWorker.ProgressChanged
        On Error Resume Next
        If TypeOf e.UserState Is ProgressMessage Then
            Dim processedMessage As ProgressMessage = CType(e.UserState, ProgressMessage)
            ShowProgressMessage(processedMessage.MsgString)
            Call SaveLog(processedMessage.MsgString, strEditorLog)

            ' This test is reached only after UserState has matched ProgressMessage, so the tree
            ' reload happens on top of the normal message and log.
            If TypeOf e.UserState Is NetworkStructureUpdatedProgressMessage Then
                Dim updatedNetworkStructureMessage As NetworkStructureUpdatedProgressMessage = CType(e.UserState, NetworkStructureUpdatedProgressMessage)
                mainServerProcess.LoadNetworkStructureInfo(treeViewNetworkStructure, Me.ListViewGroups)
            End If
        ElseIf (TypeOf e.UserState Is GetNetworkStructureMessage) Then
            ShowProgressMessage("Receive GetNetworkStructureMessage request from remote unit")
            Call SaveLog("Receive GetNetworkStructureMessage request from remote unit", strEditorLog)
        ElseIf (TypeOf e.UserState Is SetNetworkStructureMessage) Then
            ' The tree and groups are reloaded before the message is shown, and then all five file
            ' lists are refreshed as well.
            mainServerProcess.LoadNetworkStructureInfo(treeViewNetworkStructure, Me.ListViewGroups)
            ShowProgressMessage("Get new NetworkStructure from remote unit, update treeview")
            Call SaveLog("Get new NetworkStructure from remote unit, update treeview", strEditorLog)
            UpdateFileLists()
        ElseIf (TypeOf e.UserState Is GetNetworkStructureResponseMessage) Then
            mainServerProcess.LoadNetworkStructureInfo(treeViewNetworkStructure, Me.ListViewGroups)
            ShowProgressMessage("Request and get new NetworkStructure and update treeview")
            Call SaveLog("Request and get new NetworkStructure and update treeview", strEditorLog)
            UpdateFileLists()
        ElseIf TypeOf e.UserState Is PushPlayerLogMessage Then
            Dim logMsg As PushPlayerLogMessage = CType(e.UserState, PushPlayerLogMessage)
            ShowProgressMessage("Get player log message - " & logMsg.LogMsg)
            Call SaveLog("Get player log message - " & logMsg.LogMsg, strEditorLog)
        End If
    End Sub

    Private Sub ButtonConnectServer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonConnectServer.Click
        On Error Resume Next
        Dim msgFromServer As Message = New Message()

        ' With nothing selected, the first task, getting the structure, is used. An index above 4
        ' sends the plain Message built above.
        If ListTasks.SelectedIndex = -1 Then ListTasks.SelectedIndex = 0
        Select Case ListTasks.SelectedIndex
            Case 0 ' get structure
                msgFromServer = New GetNetworkStructureMessage()
            Case 1 ' get server status
                msgFromServer = New GetServerStatusMessage()
            Case 2 ' push log message
                msgFromServer = New PushPlayerLogMessage()
                ' The log text is the local unit ID followed by " @@ " and a fixed media
                ' description.
                TryCast(msgFromServer, PushPlayerLogMessage).LogMsg = mainServerProcess.mLocalMachine.unitID & " @@ Current display media - Spider.mpg"
            Case 3 ' get media status
                msgFromServer = New GetPlayerStatusMessage()
            Case 4 ' set structure
                msgFromServer = New SetNetworkStructureMessage()
                TryCast(msgFromServer, SetNetworkStructureMessage).NetworkStructure = mainServerProcess.GetNetworkStructure()
        End Select

        ' The request goes to the address typed in txtServerIP; errors are skipped.
        mainServerProcess.PlayerRequestActions(msgFromServer, txtServerIP.Text)
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Test action: downloads one fixed media file from the server address in TextBox1 into
        ' FolderMedia.
        Me.FTPDownloadFile(Me.TextBox1.Text, "/Media/Applications.jpg", FolderMedia & "\Applications.jpg")
    End Sub
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' Test action: uploads a fixed local file to the server root under a new name.
        Me.FTPUploadFile(Me.TextBox1.Text, "C:\Test.txt", "NewTest.txt")
    End Sub

    ''' <summary>
    ''' Creates a client for serverIP, downloads sourceName to localName, and then notes it in
    ''' ListBox1. If Download throws, no note is added.
    ''' </summary>
    Private Sub FTPDownloadFile(ByVal serverIP As String, ByVal sourceName As String, ByVal localName As String)

        Dim ftp As FTPclient = New FTPclient(serverIP, "mx5player", "YOUR_FTP_PASSWORD")

        'Download to local dir
        ftp.Download(sourceName, localName, True)
        Me.ListBox1.Items.Add("Finished downloading file - " & sourceName)

    End Sub

    'example of FTP upload
    Private Sub FTPUploadFile(ByVal serverIP As String, ByVal localName As String, ByVal destName As String)

        ' Builds a client under a different user name than the download, then uploads localName as
        ' destName and notes it in ListBox1.
        Dim ftp As FTPclient = New FTPclient(serverIP, "EIZServer", "YOUR_FTP_PASSWORD")

        'Upload to root
        ftp.Upload(localName, destName, 100000)

        Me.ListBox1.Items.Add("Finished uploading file - " & destName)

    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        ' Uploads the FolderLists listing files to the server's /bb/ folder.
        FTPUploadFolder(TextBox1.Text, FolderLists, "/bb/")
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        ' Downloads the server's /Lists/ folder into FolderLists.
        FTPDownloadFolder(TextBox1.Text, "/Lists/", FolderLists)
    End Sub

    Private Sub ButtonPushFiles_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonPushFiles.Click
    End Sub

    Private Sub ButtonDownloadFiles_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDownloadFiles.Click
    End Sub

    'When Click on any node
    Private Sub treeViewNetworkStructure_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles treeViewNetworkStructure.AfterSelect
        ' Nodes without a Tag are ignored. A NetworkSubdivision tag shows its machine in the
        ' property grid and, for players, a preview image; any other tag shows a relaunch notice.
        If e.Node.Tag Is Nothing Then
            Return
        End If

        Try
            If TypeOf e.Node.Tag Is NetworkSubdivision Then

                Dim mapSub As NetworkSubdivision = TryCast(e.Node.Tag, NetworkSubdivision)

                Dim mapMI As MachineInformation = mainServerProcess.GetMachineInfoByID(mapSub.MachineID)

                propPlayer.SelectedObject = mapMI
                propPlayer.Refresh()

                ' The preview is cleared first, so non-players and players without an image show a
                ' blank white box.
                picPreview.Image = Nothing
                picPreview.BackColor = Color.White

                If mapMI.unitType = MachineInformation.MachineType.Player Then 'get preview image
                    ' FolderWebImages is joined to the unit name with no separator added, so it
                    ' must already end in "\".
                    Dim strFullPath As String = FolderWebImages & mapMI.unitName & ".jpg"
                    If (File.Exists(strFullPath)) Then
                        Dim theFileInfo As New FileInfo(strFullPath)
                        ' Zero-length images are skipped, so a file still being created is not
                        ' loaded.
                        If theFileInfo.Length > 0 Then

                            Dim bmp As Image = subGetImageFromFile(strFullPath)

                            ' The thumbnail is stretched to the box size, so the image's aspect
                            ' ratio is not kept.
                            picPreview.Image = bmp.GetThumbnailImage(picPreview.Width, picPreview.Height, Nothing, IntPtr.Zero)
                            Dim bnEnabled As Boolean = mapMI.Enabled
                            If Not bnEnabled Then
                                ' Disabled players are shown in grayscale.
                                picPreview.Image = subGetGrayScaleImage(picPreview.Image)
                            End If
                            ' Tag keeps the full image path for later use of the shown preview.
                            picPreview.Tag = strFullPath
                            bmp = Nothing

                        End If
                    End If
                End If
            Else
                MessageBox.Show("A new player was recently added to the network structure. Please close and relaunch Traffic Manager Server", "New Player Found", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As ApplicationException

        End Try

        ' Keeps the selected node highlighted after focus moves to the grid or preview.
        Me.treeViewNetworkStructure.HideSelection = False ' keep highlight on the tree view control
    End Sub

    ''' <summary>
    ''' Scales an image to fit inside size while keeping its aspect ratio, using the smaller of the
    ''' two scale factors. For example, 800x600 into 200x200 gives factors 0.25 and 0.333; 0.25
    ''' wins, giving 200x150.
    ''' </summary>
    Private Function subResizeImage(ByVal imgToResize As Image, ByVal size As Size) As Image
        Dim intSourceWidth As Int32
        intSourceWidth = imgToResize.Width

        Dim intSourceHeight As Int32
        intSourceHeight = imgToResize.Height

        Dim floatPercent As Single = 0.0
        Dim floatPercentWidth As Single = 0.0
        Dim floatPercentHeight As Single = 0.0

        floatPercentWidth = (CType(size.Width, Single) / CType(intSourceWidth, Single))
        floatPercentHeight = (CType(size.Height, Single) / CType(intSourceHeight, Single))

        If floatPercentHeight < floatPercentWidth Then
            floatPercent = floatPercentHeight
        Else
            floatPercent = floatPercentWidth
        End If

        Dim intDestWidth As Int32 = CType((intSourceWidth * floatPercent), Integer)
        Dim intDestHeight As Int32 = CType((intSourceHeight * floatPercent), Integer)

        Dim bmPhoto As New Bitmap(intDestWidth, intDestHeight)

        Dim grPhoto As Graphics = Graphics.FromImage(bmPhoto)
        grPhoto.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic

        grPhoto.DrawImage(imgToResize, 0, 0, intDestWidth, intDestHeight)

        ' Only the Graphics object is disposed here; the returned bitmap belongs to the caller.
        grPhoto.Dispose()

        Return bmPhoto
    End Function

    Private Sub ShowNodeInfo(ByVal CheckNodeInfo As NetworkSubdivision)
        On Error Resume Next
    End Sub

    Private Sub UpdateNodeInfo(ByVal sNodeInfo As NetworkSubdivision)
    End Sub

    Private Sub InitialSerialPortSettings()
        'set the serial port's component value
        Me.cboCommPorts.SelectedIndex = 0
        ' These indexes depend on the order of the items in each combo box; a list with too few
        ' items makes the assignment throw.
        Me.cboBaudRate.SelectedIndex = 5
        Me.cboParity.SelectedIndex = 2
        Me.cboDataBits.SelectedIndex = 3
        Me.cboStopBits.SelectedIndex = 0

        ' Disconnect stays disabled until a port has been opened.
        Me.cmdDisconnect.Enabled = False
    End Sub

    'put the serial port value in SerialPort1 (System.IO.Ports.SerialPort type object)
    Private Sub cmdConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdConnect.Click
        'attempt to open the port ; close it if its already open
        If SerialPort1.IsOpen = True Then SerialPort1.Close()

        ' Builds the port settings from the combo box texts and opens the port. On success it
        ' swaps the button states and starts SerialTimer; on failure it only shows the error.
        Try
            ''assign serial port property values
            With SerialPort1
                ' Any parity text not listed, including "None" and "Space", gives Parity.None.
                .PortName = cboCommPorts.Text
                .BaudRate = CInt(cboBaudRate.Text)
                Select Case UCase(cboParity.Text)
                    Case "EVEN"
                        .Parity = System.IO.Ports.Parity.Even
                    Case "ODD"
                        .Parity = System.IO.Ports.Parity.Odd
                    Case "MARK"
                        .Parity = System.IO.Ports.Parity.Mark
                    Case Else
                        .Parity = System.IO.Ports.Parity.None
                End Select
                .DataBits = CInt(cboDataBits.Text)
                ' Any stop-bit value other than 2 gives One. CInt rounds halves to even, so the
                ' text "1.5" becomes 2 and gives Two.
                Select Case CInt(cboStopBits.Text)
                    Case 2
                        .StopBits = System.IO.Ports.StopBits.Two
                    Case Else
                        .StopBits = System.IO.Ports.StopBits.One
                End Select
            End With

            ''open the serial port
            SerialPort1.Open()
            ' The label and buttons change only after Open succeeds, so a failed open leaves
            ' Connect enabled and the timer off.
            Me.lblMessage.Text = SerialPort1.PortName & " connected"

            'enable\disable applicable buttons
            Me.cmdDisconnect.Enabled = True
            Me.cmdConnect.Enabled = False

            'enabling timer (of type system.windows.forms.timer), OnTick procedure processes the received data
            SerialTimer.Enabled = True 'enable

        Catch ex As Exception
            Me.lblMessage.Text = ex.Message
        End Try

    End Sub

    'closes the serial port, enables\disables the appropriate buttons, disables\stops the timer
    Private Sub cmdDisconnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDisconnect.Click
        ' Closes the port, swaps the buttons back and stops the timer. Any error is shown on the
        ' label instead.
        Try
            ''close serial port
            SerialPort1.Close()
            ' PortName stays readable after Close, so the label names the port just closed.
            Me.lblMessage.Text = SerialPort1.PortName & " disconnected"

            ''enable\disable applicable buttons
            Me.cmdDisconnect.Enabled = False
            Me.cmdConnect.Enabled = True

            ''disabling timer (of type system.windows.forms.timer), prevent from executing OnTick procedure
            SerialTimer.Enabled = False

        Catch ex As Exception
            Me.lblMessage.Text = ex.Message
        End Try
    End Sub

    Public Sub updateTextBox()

        ' Runs on the UI thread and appends whatever the port has buffered to txtDataRecieved.
        ' SerialTimer later scans that text for queue markers.
        With Me.txtDataRecieved

            ''format the received text, and append it to the textbox 
            .Font = New System.Drawing.Font("Garamond", 12, System.Drawing.FontStyle.Bold)
            .SelectionColor = System.Drawing.Color.Red
            ' ReadExisting takes everything buffered so far, while the port is still open.
            If SerialPort1.IsOpen Then .AppendText(SerialPort1.ReadExisting())
            ' Scrolls to the caret after appending, so the newest data stays in view.
            .ScrollToCaret()

        End With

    End Sub

    Private Delegate Sub myDelegate()

    ''' <summary>
    ''' Raised on a port thread, not the UI thread, so the text box is updated through BeginInvoke.
    ''' Queued calls that find nothing left in the buffer append an empty string.
    ''' </summary>
    Private Sub SerialPort1_DataReceived(ByVal sender As Object, ByVal e As System.IO.Ports.SerialDataReceivedEventArgs) Handles SerialPort1.DataReceived
        ''invoking the updateTextBox delegate without waiting, as the window may itself be waiting
        ''for this thread while it closes the port
        Me.txtDataRecieved.BeginInvoke(New myDelegate(AddressOf updateTextBox))
    End Sub

    Private Sub SerialTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SerialTimer.Tick
        ' Static keeps the value between ticks; each branch that handles a queue marker sets it
        ' back to 0.
        Static intCounter As Integer = 0
        ' The timer is off while a tick runs because ShowProgressMessage calls
        ' Application.DoEvents, which could otherwise start another tick inside this one. It is
        ' switched back on at the end, also after an error, such as a file still being written,
        ' which is logged; the next tick tries again.
        SerialTimer.Enabled = False
        ' Each tick handles the serial text markers and three drop files in the settings folder,
        ' copying each file to FolderEvents before it is acted on.
        Try
            ' "@queue off;" is tested first, so text containing both markers is cleared without
            ' sending anything.
            If InStr(txtDataRecieved.Text, "@queue off;") > 0 Then
                ' Stop EAS message recieved clear and reset
                txtDataRecieved.Clear()
                intCounter = 0
            ElseIf InStr(txtDataRecieved.Text, "@queue on;") > 0 Then
                'Start streaming serial port data cycle
                Dim strEASSerData As String = ""
                ' The whole trimmed text, markers included, is sent, and the box is cleared for
                ' the next cycle.
                strEASSerData = txtDataRecieved.Text.Trim
                txtDataRecieved.Clear()
                SerialEASSend(strEASSerData)
                ShowProgressMessage("Completed sending EAS serial data to all divisions.")
                SaveLog("Completed sending EAS serial data to all divisions.", strEditorLog)
                intCounter = 0
            ElseIf File.Exists(FolderSettings & "\EASData.txt") Then
                'Start ISDN Serial data conversion
                Dim strFileDst As String
                ' The EASData.txt file is handled only on ticks where neither queue marker is in
                ' the text.
                Dim strFileSrc As String
                strFileSrc = FolderSettings & "\EASData.txt"
                strFileDst = FolderEvents & "\EASData.txt"
                ' File.Copy without an overwrite flag throws if the target exists, so any old copy
                ' is deleted first.
                If File.Exists(strFileDst) Then
                    'File already exists and must be deleted before copy
                    File.Delete(strFileDst)
                End If
                'This will stream the EAS file to all the divisions
                File.Copy(strFileSrc, strFileDst)
                ' Each top-level tree node is passed on for sending; the drop file is deleted only
                ' after all sends return, so a failure leaves it for the next tick.
                Dim rootnode As TreeNode
                For Each rootnode In treeViewNetworkStructure.Nodes
                    GetNodeIPAndSend(rootnode)
                Next
                File.Delete(FolderSettings & "\EASData.txt")
            End If
            ' This check is separate from the chain above and can run on the same tick.
            If File.Exists(FolderSettings & "\EASStop.txt") Then
                ' Stop EAS message recieved clear and reset
                Dim strFileDst As String
                Dim strFileSrc As String
                strFileSrc = FolderSettings & "\EASStop.txt"
                strFileDst = FolderEvents & "\EASStop.txt"
                If File.Exists(strFileDst) Then
                    'File already exists and must be deleted before copy
                    File.Delete(strFileDst)
                End If
                'This will stream the EAS file to all the divisions
                File.Copy(strFileSrc, strFileDst)
                ' Each top-level node gets a stop, then the drop file is removed before EASStop
                ' and Email run.
                Dim rootnode As TreeNode
                For Each rootnode In treeViewNetworkStructure.Nodes
                    GetNodeIPAndStop(rootnode)
                Next
                File.Delete(FolderSettings & "\EASStop.txt")
                EASStop()
                Email()
            End If
            'Start EAS file data (from MIS System Format)
            'Here we copy EAS data into the Events.
            If File.Exists(FolderSettings & "\data.txt") Then
                Dim strFileDst As String
                Dim strFileSrc As String
                strFileSrc = FolderSettings & "\data.txt"
                strFileDst = FolderEvents & "\data.txt"
                If File.Exists(strFileDst) Then
                    'File already exists and must be deleted before copy
                    File.Delete(strFileDst)
                End If
                'This will stream the EAS file to all the divisions
                File.Copy(strFileSrc, strFileDst)
                EASFile()
                Email()
                File.Delete(FolderSettings & "\data.txt")
            End If
        Catch ex As Exception
            ' The exception is logged, and the Finally block below turns the timer back on.
            SaveLog("An error occurred within the SerialTimer_Tick event: " & ex.Message)
        Finally
            SerialTimer.Enabled = True
        End Try
    End Sub
End Class
