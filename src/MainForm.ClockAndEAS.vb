' Drives the main window's periodic work from a one-second-style timer tick, and builds, uploads
' and emails EAS (emergency alert) messages. RunClock_Tick keeps a static tick counter. It uses
' that counter to schedule the preview refresh, the node status sweep and the ten-minute playlist
' and auto-sense work. The EAS path writes MXEASDataFile first and then pushes that same file by
' FTP to every enabled node in treeViewNetworkStructure. TFTAlertEmail parses the file back into
' txtSubject and txtBody, and Email sends whatever those text boxes hold. The order of these calls
' therefore matters. The timer and EAS code also share the data.txt key=value files and the
' lstEASEvents selection.
Imports Microsoft.Win32
Imports System.IO
Imports System.Xml
Imports System.Data.OleDb
Imports DalreNor.TalvaZa.Server.ModFunctions

Partial Public Class MainForm
   Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
   ''' <summary>
   ''' Tree of the network whose nodes carry NetworkSubdivision tags. Both the status sweep and the
   ''' EAS upload walk it recursively from its root nodes.
   ''' </summary>
   Public WithEvents treeViewNetworkStructure As System.Windows.Forms.TreeView

#End Region

#Region "Timer Periods Processing"
   'RunClock_Tick event will check player status, player schedule and play list for main window
   Private Sub RunClock_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RunClock.Tick
      ' Survives between ticks. It is reset to 0 only by the status sweep below, and the Finally
      ' block then makes it 1, so the value 0 is seen again only on the very first tick.
      Static intTick As Int32 = 0
      ' Fallback sweep period used when ResponseOverdueTime is empty.
      Dim intErrorPeriod As Integer = 20000
      Try
         ' The timer is stopped while the tick runs and restarted in Finally, so
         ' Application.DoEvents further down cannot start a second, overlapping tick.
         RunClock.Enabled = False
#Region "If Schedule is changed from OFF to ON status"
         ' The structure file is reloaded before the pending IDs are looked up, so
         ' GetMachineInfoByID sees the file's current content.
         If mainServerProcess.mUpdatePlayers.UpdatePlayerList.Count > 0 Then
            mainServerProcess.LoadNetworkStructureFile(FilePathNetworkStructure)
            For Each strID As String In mainServerProcess.mUpdatePlayers.UpdatePlayerList
               Dim playerinfo As MachineInformation
               playerinfo = mainServerProcess.GetMachineInfoByID(strID)
               ' Only players with a schedule are flagged UpdateReady = 1 and have their INI
               ' rewritten; players without one are skipped.
               If playerinfo.Schedule <> "" Then
                  playerinfo.UpdateReady = 1
                  mainServerProcess.subChangePlayerINI(playerinfo)
               End If
            Next
            ' The list is emptied so the next tick does not redo these players, and the status
            ' file is then saved with the new flags.
            mainServerProcess.mUpdatePlayers.UpdatePlayerList.Clear()
            mainServerProcess.subSavePlayerStatusFile()
            ' Removes repeated level names while keeping the first occurrence in order, e.g.
            ' {"A","B","A"} becomes {"A","B"}. The list is rebuilt only when duplicates were
            ' found.
            If mainServerProcess.mNetworkStructure.Levels.Count > 2 Then
               'If Player ReadPlayerINI error and EIZStd level member is added with a length number
               'Remove the third leveled EIZStd
               Dim intIndex As Integer
               Dim mlstLevels As New List(Of String)
               Dim intTotalLevels As Integer = 0
               For intIndex = 0 To mainServerProcess.mNetworkStructure.Levels.Count - 1
                  If Not mlstLevels.Contains(mainServerProcess.mNetworkStructure.Levels.Item(intIndex)) Then
                     mlstLevels.Add(mainServerProcess.mNetworkStructure.Levels.Item(intIndex))
                  End If
                  intTotalLevels += 1
               Next
               'Update the mlstLevels if it is different from the source
               If mlstLevels.Count < mainServerProcess.mNetworkStructure.Levels.Count Then
                  mainServerProcess.mNetworkStructure.Levels.Clear()
                  For intIndex = 0 To mlstLevels.Count - 1
                     mainServerProcess.mNetworkStructure.Levels.Add(mlstLevels.Item(intIndex))
                  Next
               End If
            End If
         End If

         'If network player data is changed, update player(s)
         If System.IO.File.Exists(FolderSettings & "\PlayersToUpdate.txt") Then
            Dim strPlayersChanged As String = FolderSettings & "\PlayersToUpdate.txt"

            Kill(strPlayersChanged)
            mainServerProcess.LoadNetworkStructureFile(FilePathNetworkStructure)
            For Each strID As String In mainServerProcess.cllPlayers
               Dim playerinfo As MachineInformation
               playerinfo = mainServerProcess.GetMachineInfoByID(strID)
               If playerinfo.Schedule <> "" Then
                  playerinfo.UpdateReady = 1
                  mainServerProcess.subChangePlayerINI(playerinfo)
               End If
            Next

         End If
#End Region

#Region "Tick every 20 seconds"
         If mainServerProcess.mNetworkStructure.RootDivision.ResponseOverdueTime <> "" Then
            ' The value is in minutes and becomes a count of one-second ticks, e.g. "30" gives 1800.
            ' A non-numeric value makes CInt throw, and the outer Catch logs it and skips the rest
            ' of this tick.
            intErrorPeriod = CInt(mainServerProcess.mNetworkStructure.RootDivision.ResponseOverdueTime) * 60
         End If

#Region "Check Selected Player Status every min (Preview image)"
         ' A non-Nothing Tag on the property grid suppresses this refresh. Instead the editing
         ' branch at the end of the tick runs.
         If propPlayer.Tag Is Nothing Then
            Const CHECK_INTERVAL As Integer = 50
            ' Runs when intTick is a multiple of 300 ticks, i.e. on the first tick and then every
            ' 300 ticks counted from the last sweep reset.
            If intTick Mod (CHECK_INTERVAL * 6) = 0 Then 'Every 5 min
               Dim playerinfo As MachineInformation
               Dim imgThumb As Image
               ' If nothing is selected in the grid, playerinfo is Nothing, the next access
               ' throws, and the outer Catch logs it and skips the rest of this tick.
               playerinfo = CType(propPlayer.SelectedObject, MachineInformation)
               picPreview.Image = Nothing
               picPreview.BackColor = Color.White
               Dim strPreviewImageFile As String = FolderWebImages & playerinfo.unitName & ".jpg"
               If File.Exists(strPreviewImageFile) Then
                  Try
                     Dim lngImageFileSize As Long
                     ' A zero-length file, e.g. one still being written, is skipped and leaves the
                     ' preview blank.
                     Dim fInfoGetImage As New FileInfo(strPreviewImageFile)
                     lngImageFileSize = fInfoGetImage.Length
                     If lngImageFileSize > 0 Then
                        ' If subGetImageFromFile returns Nothing, the next line throws a
                        ' NullReferenceException. The inner Catch only takes ApplicationException,
                        ' so the outer Catch handles it and the rest of this tick is skipped.
                        imgThumb = subGetImageFromFile(strPreviewImageFile)
                        picPreview.Image = imgThumb.GetThumbnailImage(picPreview.Width, picPreview.Height, Nothing, System.IntPtr.Zero)
                        If Not playerinfo.Enabled Then 'not show the thumbnail image of this disabled player
                           picPreview.Image = subGetGrayScaleImage(picPreview.Image)
                        End If
                        imgThumb = Nothing
                     End If

                  Catch ex As ApplicationException
                     SaveLog(ex.Message & " getting thumbnail in RunClock_Tick event")
                  End Try

               Else
                  picPreview.Image = Nothing

               End If
               ' Inside the multiple-of-300 branch this is true only when intTick is 0, which
               ' happens only on the first tick. The tree is therefore filled once at startup.
               If intTick < (CHECK_INTERVAL * 3) Then
                  'Only fill the treeview the first 3 runs after startup
                  mainServerProcess.FillTreeView(mainServerProcess.mNetworkStructure.RootDivision, treeViewNetworkStructure)
               End If
               Dim nodeinfo As NetworkSubdivision
               ' Assumes a node is selected. A Nothing SelectedNode or a non-NetworkSubdivision
               ' tag throws into the outer Catch.
               nodeinfo = TryCast(treeViewNetworkStructure.SelectedNode.Tag, NetworkSubdivision)
               ' Server and player nodes are refreshed through different lookups before the
               ' machine information is built from the node.
               If nodeinfo.Server IsNot Nothing Then
                  nodeinfo = mainServerProcess.subGetServerInfo(nodeinfo)
               ElseIf nodeinfo.Player IsNot Nothing Then
                  nodeinfo = mainServerProcess.subGetPlayerInfoFromID(nodeinfo)
               End If
               playerinfo = New MachineInformation
               playerinfo.ID = nodeinfo.MachineID
               playerinfo = mainServerProcess.GetMachineInfo(nodeinfo)
               ' While the grid has focus the user may be mid-edit, so the object is not replaced.
               ' The status file is still saved.
               If Not propPlayer.Focused Then
                  'If user is editing a value do not refresh
                  propPlayer.SelectedObject = playerinfo
                  propPlayer.Refresh()
                  Application.DoEvents()
               End If
               mainServerProcess.subSavePlayerStatusFile()
               Me.Cursor = Cursors.Default
            End If
         End If 'If propPlayer.tag is Nothing then
#End Region

#End Region
         ' Recomputes the period only when the value is set but the first conversion gave zero.
         If mainServerProcess.mNetworkStructure.RootDivision.ResponseOverdueTime <> "" And intErrorPeriod = 0 Then
            intErrorPeriod = CInt(mainServerProcess.mNetworkStructure.RootDivision.ResponseOverdueTime) * 60
         End If
#Region "Tick every fixed seconds - intErrorPeriod"

         ' The intTick > 0 test is needed because 0 Mod anything is 0, which would sweep on the
         ' very first tick. An overdue time of 0 gives no period, and no sweep.
         If (intTick > 0) AndAlso (intErrorPeriod > 0) AndAlso (intTick Mod intErrorPeriod = 0) Then
            ' Walks every root and, recursively, every child node, re-reading each tagged node's
            ' player INI.
            For Each tnode As TreeNode In treeViewNetworkStructure.Nodes
               subGetNodeStatus(tnode)
            Next
            ' After this reset, intTick is 0 when the ten-minute test below runs, so every sweep
            ' also triggers the ten-minute block in the same tick. All Mod schedules then count
            ' from the reset.
            intTick = 0
         End If
#End Region

#Region "Tick every 10 Minutes - 10 minutes * 60 seconds = 600 intervals"
         'Tick every 10 minute
         If intTick Mod (10 * 60) = 0 Then

#Region "Auto-Sense"
            If chkAutoSense.Checked = True Then
               subNewPlayerCheck() 'Search for new players and Check AutoSense's SubnetComboList list for new IP Address and create root XML file and folder
            End If
#End Region

            'Search for directory e.g C:\TalvaZa\EIZStd\SubnetName folder to create new Player->add to TreeView
            subCheckForMerge()

#Region "Check Player playlists and update the INI File"
            'Dir point to first folder (SubnetName) which is a name of subdivision not server name
            Dim CurrentFolder, strCurrentPlayer As String
            For Each strCurrentPlayer In mainServerProcess.cllPlayers
               Dim selPlayer As NetworkSubdivision

               ' Each player name is resolved through the tree. An empty Playlists object is
               ' attached when missing so the Shuffle test below can be read.
               selPlayer = mainServerProcess.GetNodeInfoFromName(treeViewNetworkStructure, strCurrentPlayer)
               If selPlayer.Playlists Is Nothing Then
                  Dim playlists As New SubdivisionPlaylists
                  selPlayer.Playlists = playlists
               End If
               If selPlayer.Playlists.Shuffle Then 'this means the editor sets the Load List format to Wipe
                  'All the child folders are time folders, one level down
                  'the down level folders are event list folder
                  'bottom level are thumbnails
                  CurrentFolder = FolderEIZPlayer & "\" & selPlayer.Name & "\" & selPlayer.MachineID & ".INI"
                  If File.Exists(CurrentFolder) Then
                     Dim datFileModifiedTime As DateTime = File.GetLastWriteTime(CurrentFolder)
                     ' TotalMinutes is the minutes since the last write. For example, written 45
                     ' minutes ago with UploadFrequency "60" gives 45 < 60, so the sets are
                     ' merged. A non-numeric frequency makes CDbl throw into the outer Catch.
                     Dim dtNow As DateTime = DateTime.Now()
                     Dim time As TimeSpan = dtNow.Subtract(datFileModifiedTime)
                     ' A negative TotalMinutes means a write time in the future, and such files
                     ' are not merged. An empty UploadFrequency also skips the merge.
                     If time.TotalMinutes >= 0 And selPlayer.UploadFrequency.Length > 0 Then
                        If time.TotalMinutes < CDbl(selPlayer.UploadFrequency) Then
                           subMergeSets(selPlayer.Name, selPlayer.Playlists.CurrentPlaylist)
                        End If
                     End If
                  End If
               End If
            Next
#End Region
            ' Playlist info is refreshed from the root after the per-player merges and before the
            ' playlists INI is written, so the INI reflects the merged sets.
            subUpdatePlaylistInfo(mainServerProcess.mNetworkStructure.RootDivision)

            'Fixed Bug 300180,Random 
            mainServerProcess.subCreatePlaylistsINI()
         End If

         If (intTick Mod (10 * 60) = 0) And (propPlayer.Tag IsNot Nothing) Then
            ' While the grid is in edit mode, the Leave handler is called directly every 600 ticks
            ' so that pending edits are saved.
            propPlayer_Leave(sender, e)
            'If the user is editing the player node, we will save the changes in the next 10 minutes
         End If


#End Region

         Exit Sub

      Catch ex As Exception
         ' GDI+ errors get an extra log line with a cleanup hint. Every other error is logged
         ' once.
         If ex.Message.Contains("A generic error occurred in GDI+") Then
            SaveLog("An error occurred within the RunClock_Tick event: " & ex.Message)
            SaveLog("To fix this error, delete all player .jpgs in the ""C:\inetpub\wwwroot\tmlive\TNImage"" folder for this network")
         Else
            SaveLog("An error occurred within the RunClock_Tick event: " & ex.Message)
         End If

      Finally
         ' The counter advances and the timer restarts even when the tick failed, so one bad tick
         ' does not stop the schedule.
         intTick += 1
         RunClock.Enabled = True
      End Try

   End Sub 'end of RunClock_Tick

   ''' <summary>
   ''' Depth-first, parent before children. Untagged nodes are not read, but their children still
   ''' are.
   ''' </summary>
   Private Sub subGetNodeStatus(ByVal tnode As TreeNode)
      Dim childnode As TreeNode

      If tnode.Tag IsNot Nothing Then
         mainServerProcess.subReadPlayerINI(tnode, True)
      End If

      If tnode.Nodes.Count > 0 Then
         For Each childnode In tnode.Nodes
            subGetNodeStatus(childnode)
         Next
      End If
   End Sub

   ''' <summary>
   ''' Reads the whole file into memory and builds the image from a MemoryStream, so the file is not
   ''' held open after return. FileShare.ReadWrite lets other processes keep writing it. On any
   ''' error it logs and returns Nothing.
   ''' </summary>
   Public Function subGetImageFromFile(ByVal strFile As String) As Image
      Dim intLength As Integer
      Dim imgResult As Image = Nothing
      Try
         Using fs As New FileStream(strFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            ' VB array bounds are inclusive, so the buffer holds Length + 1 bytes. A file over
            ' Int32.MaxValue bytes makes Convert.ToInt32 throw into the Catch.
            Dim byteArray(Convert.ToInt32(fs.Length)) As Byte
            intLength = Convert.ToInt32(fs.Length)
            fs.Read(byteArray, 0, Convert.ToInt32(fs.Length))
            fs.Flush()
            fs.Close()
            Dim ms As New MemoryStream(byteArray)
            imgResult = Image.FromStream(ms, True, False)
         End Using
      Catch ex As Exception
         ' intLength is still 0 if the failure came before the length was read, which shows in the
         ' log how far the read got.
         SaveLog("An error occurred in subGetImageFromFile: " & ex.Message & "  byteArray.Length: " & CStr(intLength))
      End Try
      Return imgResult
   End Function

#End Region 'Timer Periods Processing

#Region "Prepare EAS Events"
   ''' <summary>
   ''' Fills the alert email fields from the first line of the stop file plus a timestamp. It does
   ''' nothing if the file is missing.
   ''' </summary>
   Private Sub EASStop()
      Dim strTs As String

      Dim strDateString As String
      Dim strTimeString As String
      strDateString = Format(Now(), "MM/dd/yyyy")
      ' "hh:mm:tt" gives a 12-hour hour, the minutes and the AM/PM designator, e.g. "03:45:PM".
      strTimeString = Format(Now(), "hh:mm:tt")
      strTs = strDateString & " " & strTimeString

      If File.Exists(MXEASStopFile) Then
         Dim srEAS As StreamReader
         Dim strLine As String
         srEAS = File.OpenText(MXEASStopFile)
         strLine = srEAS.ReadLine
         txtBody.Text = strLine & " at " & strTs
         txtSubject.Text = "EAS Event"
         srEAS.Close()
      End If
   End Sub

   Private Sub EASFile()
      Dim sFile As String
      sFile = FolderEvents & "\" & "data.txt"

      Dim strTs As String

      Dim strDateString As String
      Dim strTimeString As String
      strDateString = Format(Now(), "MM/dd/yyyy")
      strTimeString = Format(Now(), "hh:mm:tt")
      strTs = strDateString & " " & strTimeString

      ' Two passes. The first sets the subject and body from the file's first line; the second
      ' lets EVENT= and BODY= lines override them. A later matching line wins, and empty values
      ' are ignored.
      If File.Exists(sFile) Then
         Dim sr As StreamReader
         Dim s As String
         sr = File.OpenText(sFile)
         s = sr.ReadLine
         txtSubject.Text = Trim(s)
         txtBody.Text = s & " has been sent at " & strTs
         sr.Close()

         sr = File.OpenText(sFile)
         s = sr.ReadLine
         While Not s Is Nothing
            Dim bOn As Boolean
            Dim strKey As String
            Dim strValue As String

            If InStr(s, "=") > 0 Then
               ' The key is the text before the first "=" and the value is everything after it, so
               ' "BODY=a=b" gives the value "a=b".
               strKey = Mid(s, 1, InStr(s, "=") - 1)
               strValue = Mid(s, InStr(s, "=") + 1)
               Select Case UCase(strKey)
                  Case "EVENT"
                     If strValue <> "" Then
                        bOn = True
                        txtSubject.Text = strValue

                     End If
                  Case "BODY"
                     If strValue <> "" Then
                        bOn = True
                        txtBody.Text = strValue
                     End If
               End Select

            End If

            s = sr.ReadLine
         End While
         sr.Close()

      End If

   End Sub

   ''' <summary>
   ''' With On Error Resume Next, a failing statement is skipped and the following ones still run. A
   ''' failed upload therefore does not stop the emails.
   ''' </summary>
   Private Sub SerialEASSend(ByVal easMsg As String)
      Dim objNode As TreeNode
      On Error Resume Next

      ' The data file must be written before the uploads and before TFTAlertEmail, since both read
      ' MXEASDataFile.
      Call CreateSerialEASDataFile(easMsg)

      'Send to all units (the MX-5 will override the repeat)

      For Each objNode In treeViewNetworkStructure.Nodes
         GetNodeIPAndSend(objNode)
      Next objNode

      TFTAlertEmail()
      Email()

   End Sub

   ''' <summary>
   ''' Writes MXEASDataFile as two lines: the full message, then the alert text taken from it. An
   ''' empty message returns before the file is created, so any earlier file is left unchanged.
   ''' </summary>
   Private Sub CreateSerialEASDataFile(ByVal easMsg As String)
      Dim EASdata() As String
      Dim EASdata_UDTM() As String
      Dim Temp As String
      Dim Temp_UDTM As String
      Temp = ""
      Temp_UDTM = ""

      If easMsg = "" Then Exit Sub

      ' Write it out
      Dim streamOut As StreamWriter
      streamOut = File.CreateText(MXEASDataFile)
      ' Do the main text
      streamOut.WriteLine(Trim(easMsg))

      ' Split it apart using the ; delimter
      EASdata = Split(Trim(easMsg), ";")

      Dim Index As Integer


      ' The last matching segment wins. For example, "@begin,92;TORNADO WARNING FOR X@end;@queue
      ' on" gives Temp = "TORNADO WARNING FOR X@end".
      For Index = LBound(EASdata) To UBound(EASdata)
         ' A segment that contains "@end" but is not exactly "@end" holds the message's text.
         If EASdata(Index) <> "" And EASdata(Index) <> "@end" And InStr(EASdata(Index), "@end") > 0 Then
            Temp = EASdata(Index).ToString.Trim
         End If
      Next

      EASdata_UDTM = Split(Trim(Temp), "@")
      ' Every pass takes element 0, so the result is the text before the first "@", here "TORNADO
      ' WARNING FOR X". If no segment matched, Temp is "" and an empty line is written.
      For Index = LBound(EASdata_UDTM) To UBound(EASdata_UDTM)
         Temp_UDTM = EASdata_UDTM(0).ToString.Trim
      Next
      Dim myString As String
      myString = Temp_UDTM
      streamOut.WriteLine(Trim(myString))

      streamOut.Close()

      Exit Sub

   End Sub

   ''' <summary>
   ''' Rebuilds the email subject and body from the first line of MXEASDataFile, using the same
   ''' segment parsing as CreateSerialEASDataFile.
   ''' </summary>
   Private Sub TFTAlertEmail()
      Dim EASdata() As String
      Dim EASdata_UDTM() As String
      Dim Index As Integer
      Dim Temp As String
      Dim Temp_UDTM As String
      Dim Temp_Subject As String = ""
      Temp = ""
      Temp_UDTM = ""
      ' The shared MXEASDataFile path is reassigned here, so every later upload in this session
      ' uses the fallback path too.
      If File.Exists(MXEASDataFile) = False Then
         MXEASDataFile = Application.StartupPath & "\Application\Events\EASdata.txt"
      End If

      Dim nowString As String
      Dim dateNowString As String
      Dim timeNowString As String
      dateNowString = Format(Now(), "MM/dd/yyyy")
      timeNowString = Format(Now(), "hh:mm:tt")
      nowString = dateNowString + " " + timeNowString

      If File.Exists(MXEASDataFile) Then
         ' Make sure the file and directory exists, which it should
         Dim streamIn As StreamReader
         Dim myString As String

         ' read it back
         streamIn = File.OpenText(MXEASDataFile)

         myString = streamIn.ReadLine()
         If myString <> "" Then

            ' Split it apart using the ; delimter
            EASdata = Split(Trim(myString), ";")
            For Index = LBound(EASdata) To UBound(EASdata)
               ' The ticker line from CreateInstantEASDataFile has the same shape
               ' ("...;@floff;EVENT@end;@pc,92;..."), so this yields the upper-cased event name
               ' for either kind of file.
               If EASdata(Index) <> "" And EASdata(Index) <> "@end" And InStr(EASdata(Index), "@end") > 0 Then
                  Temp = EASdata(Index).ToString.Trim
               End If
            Next

            EASdata_UDTM = Split(Trim(Temp), "@")
            For Index = LBound(EASdata_UDTM) To UBound(EASdata_UDTM)
               Temp_UDTM = EASdata_UDTM(0).ToString.Trim
            Next
            txtBody.Text = Temp_UDTM & " HAS BEEN SENT AT " & nowString
            ' The subject is the text before the first "FOR". Split is case-sensitive here and
            ' also splits inside words, e.g. "FLOOD FORECAST" gives the subject "FLOOD".
            EASdata_UDTM = Split(Trim(Temp_UDTM), "FOR")
            For Index = LBound(EASdata_UDTM) To UBound(EASdata_UDTM)
               Temp_Subject = EASdata_UDTM(0).ToString.Trim
            Next

            txtSubject.Text = Trim(Temp_Subject)


         End If
         streamIn.Close()
      End If
   End Sub

   ''' <summary>
   ''' The order matters: the instant file is sent, then saveEvents writes data.txt, and
   ''' SaveEmailFile reads that file back into the subject and body fields.
   ''' </summary>
   Private Sub btnEASSend_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnEASSend.Click
      'btnEAS is the Send button
      'use ftp to upload the file to MX5 over ethernet
      Call InstantEASSend()

      Call saveEvents()

      Call SaveEmailFile()
   End Sub
#End Region 'Prepare EAS Events

#Region "EAS email"
   ''' <summary>
   ''' Sends txtSubject and txtBody from txtFrom to each ";"-separated address, through the SMTP
   ''' host named in txtServer. Because of On Error Resume Next, a bad or empty address piece (e.g.
   ''' a trailing ";") is skipped and the others are still added.
   ''' </summary>
   Private Sub Email()
      Dim Index As Integer
      Dim mailTo As String

      On Error Resume Next
      Dim mail As System.Net.Mail.MailMessage
      mail = New System.Net.Mail.MailMessage
      mail.From = New System.Net.Mail.MailAddress(txtFrom.Text)

      If txtTo.Text <> "" Then
         mailTo = txtTo.Text
         If mailTo <> "" Then
            Dim arrMailTo() As String
            arrMailTo = Split(mailTo, ";")
            For Index = 0 To arrMailTo.Length - 1
               mail.To.Add(arrMailTo(Index).ToString)
            Next

         End If

      End If
      mail.Subject = txtSubject.Text
      mail.Body = txtBody.Text

      Dim smtp As New System.Net.Mail.SmtpClient(txtServer.Text)
      smtp.Send(mail)
   End Sub

   Private Sub saveEvents()
      Dim sFile As String
      Dim strEvent As String

      sFile = FolderSettings & "\" & "data.txt"

      Dim strTs As String

      Dim strDateString As String
      Dim strTimeString As String
      strDateString = Format(Now(), "MM/dd/yyyy")
      strTimeString = Format(Now(), "hh:mm:tt")
      strTs = strDateString & " " & strTimeString

      Dim sw As StreamWriter

      ' With no selected event, nothing is written and any earlier data.txt is left unchanged.
      If lstEASEvents.SelectedIndex < 0 Then Exit Sub
      strEvent = lstEASEvents.Items(lstEASEvents.SelectedIndex).ToString
      Dim UDTM As String

      ' CRLF pairs become backticks so the multi-line text stays on one UDTM= line, e.g. "Line1",
      ' CRLF, "Line2" becomes "Line1`Line2".
      UDTM = Replace(txtUDTM.Text, Chr(13) & Chr(10), "`")

      sw = File.CreateText(sFile)
      sw.WriteLine("EVENT=" & strEvent)
      sw.WriteLine("UDTM=" & Trim(UDTM))
      sw.WriteLine("BODY=Event " & strEvent & " has been sent at " & strTs)
      sw.Close()
   End Sub

   ''' <summary>
   ''' Adds to the EAS event list each event named in the [EVENTS] section of strFile that is not
   ''' listed yet, as DataFile does for MXEASSettings.INI. blnLoaded tells whether the file was read.
   ''' </summary>
   Private Sub subLoadEvents(ByVal strFile As String, ByRef blnLoaded As Boolean)
      blnLoaded = File.Exists(strFile)
      If Not blnLoaded Then Exit Sub
      Dim blnEvents As Boolean = False
      For Each strLine As String In File.ReadAllLines(strFile)
         ' Any section header switches collection on or off. Only lines inside [EVENTS] with a
         ' non-empty key (the "=" not in first place) add an event.
         If Trim(strLine).StartsWith("[") Then
            blnEvents = (UCase(Trim(strLine)) = "[EVENTS]")
         ElseIf blnEvents And InStr(strLine, "=") > 1 Then
            Dim strEvent As String = Mid(strLine, 1, InStr(strLine, "=") - 1)
            If Not lstEASEvents.Items.Contains(strEvent) Then lstEASEvents.Items.Add(strEvent)
         End If
      Next
   End Sub

   Private Sub SaveEmailFile()
      Dim sFile As String
      Dim strKey As String
      Dim strValue As String

      Dim bLoaded As Boolean

      sFile = FolderSettings & "\" & "data.txt"

      On Error Resume Next

      If File.Exists(sFile) Then

         ' The data.txt written by saveEvents has no section headers, so in that case only
         ' Main.ini adds events. bLoaded reflects only the last call.
         subLoadEvents(sFile, bLoaded)

         'Load AcceptableEvents
         subLoadEvents(FolderApplication & "\Events\Main.ini", bLoaded)

         Dim strLine As String
         Dim sr As StreamReader

         sr = File.OpenText(sFile)
         strLine = sr.ReadLine
         Dim bOn As Boolean = False
         While Not strLine Is Nothing

            ' Same key=value parsing as EASFile: EVENT sets the subject, BODY sets the body, and a
            ' later line overrides an earlier one.
            If InStr(strLine, "=") > 0 Then
               strKey = Mid(strLine, 1, InStr(strLine, "=") - 1)
               strValue = Mid(strLine, InStr(strLine, "=") + 1)
               Select Case UCase(strKey)

                  Case "EVENT"
                     If strValue <> "" Then
                        bOn = True
                        txtSubject.Text = strValue

                     End If
                  Case "BODY"
                     If strValue <> "" Then
                        bOn = True
                        txtBody.Text = strValue

                     End If
               End Select
            End If
            strLine = sr.ReadLine
         End While
         sr.Close()
      End If
   End Sub

   ''' <summary>
   ''' Requires a selected event and at least one tree node; otherwise only the prompt is shown.
   ''' Errors are skipped line by line, so the uploads run even if the data file could not be
   ''' rewritten.
   ''' </summary>
   Private Sub InstantEASSend()
      On Error Resume Next
      If lstEASEvents.SelectedItems.Count > 0 And treeViewNetworkStructure.Nodes.Count > 0 Then
         ' The tab is switched and DoEvents is called so the progress view is painted before the
         ' long upload loop.
         TabMainForm.SelectedIndex = 1
         Application.DoEvents()

         ShowProgressMessage("Start sending Instant EAS Event Command.")
         SaveLog("Start sending Instant EAS Event Command.", strEditorLog)

         CreateInstantEASDataFile()


         'Send to all units (the MX-5 will override the repeat)
         Dim objNode As TreeNode

         For Each objNode In treeViewNetworkStructure.Nodes
            GetNodeIPAndSend(objNode)

         Next objNode

         ShowProgressMessage("Finished sending Instant EAS Event Command.")
         SaveLog("Finished sending Instant EAS Event Command.", strEditorLog)

         MessageBox.Show("Finished sending Instant EAS Event Command.")

         Exit Sub
      End If
      MessageBox.Show("Please select an event to send.", Me.Text, MessageBoxButtons.OK)
      Return

   End Sub


   ''' <summary>
   ''' Uploads MXEASDataFile to each node that has an address and EAS enabled, then recurses into
   ''' children. A failed upload is logged and does not stop the walk.
   ''' </summary>
   Private Sub GetNodeIPAndSend(ByVal tnode As TreeNode)
      Dim ServerIPAddress As String = ""

      Dim onOff As String
      onOff = ""
      Dim playerinfo As MachineInformation
      If tnode.Tag IsNot Nothing Then
         Dim nodeinfo As NetworkSubdivision 'Get selected setting information
         nodeinfo = TryCast(tnode.Tag, NetworkSubdivision)
         playerinfo = mainServerProcess.GetMachineInfo(nodeinfo)

         ServerIPAddress = playerinfo.unitAddress
         ' unitEAS goes through CInt, Abs and then a string: True becomes -1, then 1, then "1",
         ' which passes the test below. False becomes "0" and is skipped.
         onOff = Math.Abs(CInt(playerinfo.unitEAS)).ToString
         If ServerIPAddress <> "" And (onOff.ToUpper = "TRUE" Or onOff.ToUpper = "1") Then

            ShowProgressMessage("Start sending the EASData.txt to " & ServerIPAddress)
            SaveLog("Start sending the EASData.txt to " & ServerIPAddress, strEditorLog)

            Dim client As New FTPclient(ServerIPAddress, "<ftp-user>", "<ftp-password>")
            If client.Upload(MXEASDataFile, "MX EAS\Remote\EASData.txt", 100000) Then
               ShowProgressMessage("Finished sending the EASData.txt to " & ServerIPAddress)
               SaveLog("Finished sending the EASData.txt to " & ServerIPAddress, strEditorLog)

            Else
               ShowProgressMessage("Error sending EASData.txt to this IP: " & ServerIPAddress)
               SaveLog("Error sending EASData.txt to this IP: " & ServerIPAddress, strEditorLog)


            End If
         End If

      End If
      If tnode.Nodes.Count > 0 Then
         For Each nchildnode As TreeNode In tnode.Nodes
            GetNodeIPAndSend(nchildnode)
         Next
      End If

   End Sub

   ''' <summary>
   ''' Returns the node's unitAddress. It returns "" for a Nothing node, or when the lookup fails
   ''' under On Error Resume Next.
   ''' </summary>
   Private Function GetNodeIPInfo(ByVal CheckNodeInfo As NetworkSubdivision) As String
      On Error Resume Next
      Dim NodeIPAddress As String = ""
      Dim ComputerIPInfo As MachineInformation
      If CheckNodeInfo IsNot Nothing Then
         ComputerIPInfo = New MachineInformation
         ComputerIPInfo = mainServerProcess.GetMachineInfo(CheckNodeInfo)
         NodeIPAddress = ComputerIPInfo.unitAddress
      End If
      Return NodeIPAddress
   End Function

   ''' <summary>
   ''' Writes MXEASDataFile as three lines: the ticker directives wrapped around the upper-cased
   ''' selected event, the UDTM text with CRLF turned into backticks, and the dwell value. Callers
   ''' must ensure an event is selected, since SelectedIndex -1 throws.
   ''' </summary>
   Private Sub CreateInstantEASDataFile()
      Dim BeginString As String
      Dim EndString As String
      Dim UDTM As String
      Dim tickerString As String

      BeginString = "@INIT QUEUE;@begin,91;@bkcol,9;@end;@begin,92;@bkcol,9;@chcol,16;@pfont,2;@crawl position,40;@crawl size 40;@floff;"

      ' MediaComplex's directive for 'EMERGENCY' ticker text

      EndString = "@end;@pc,92;@med;@enqueue,91,1,1;@queue on;"
      tickerString = BeginString + UCase(lstEASEvents.Items(lstEASEvents.SelectedIndex).ToString) + EndString

      UDTM = Replace(txtUDTM.Text, Chr(13) & Chr(10), "`")

      ' Write it out
      Dim streamOut As StreamWriter
      streamOut = File.CreateText(MXEASDataFile)
      ' Do the main text
      streamOut.WriteLine(Trim(tickerString))
      streamOut.WriteLine(Trim(UDTM))
      ' When infinite dwell is checked, the fixed value 9999 is written in place of txtDwell.
      If chkInfinite.Checked = True Then
         streamOut.WriteLine("9999")
      Else
         streamOut.WriteLine(Trim(txtDwell.Text))
      End If
      streamOut.Close()
   End Sub

#End Region 'EAS email
End Class
