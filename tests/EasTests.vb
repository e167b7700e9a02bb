Imports System.Reflection

''' <summary>
''' EAS alerts and text messages sent to the EAS units of the network, and the notice e-mails.
''' The units are FTP servers; the instant alert logs in with one login, the other sends with
''' another, as the code has them.
''' </summary>
Public Class EasTests
    Implements IClassFixture(Of RunningProgram)

    ''' <summary>
    ''' The login of units that take the instant and serial alerts; the text and stop sends go to
    ''' units made with FtpServer.User and FtpServer.Password.
    ''' </summary>
    Private Const AlertUser As String = "<ftp-user>"
    Private Const AlertPassword As String = "<ftp-password>"
    Private Const Alert As String = "@INIT QUEUE;@begin,91;@bkcol,9;@end;@begin,92;@bkcol,9;@chcol,16;@pfont,2;@crawl position,40;@crawl size 40;@floff;TORNADO WARNING FOR TEST COUNTY@end;@pc,92;@med;@enqueue,91,1,1;@queue on;"
    Private ReadOnly program As RunningProgram
    Private ReadOnly form As MainForm

    ''' <summary>
    ''' The class fixture gives every test in this class the same RunningProgram, so added players,
    ''' settings and the process log carry over from one test to the next.
    ''' </summary>
    Public Sub New(ByVal program As RunningProgram)
        Me.program = program
        form = program.Form
    End Sub

    ''' <summary>
    ''' A unit that takes files with the login given, with the folder that alerts go to.
    ''' </summary>
    Private Shared Function NewUnit(ByVal login As String, ByVal loginPassword As String) As FtpServer
        Dim server As New FtpServer(login, loginPassword)
        ' Uploads land in MX EAS\Remote under the server's root; Received reads from the same
        ' folder.
        Directory.CreateDirectory(Path.Combine(server.Root, "MX EAS", "Remote"))
        Return server
    End Function

    ''' <summary>
    ''' The lines of the file name that unit received, or Nothing.
    ''' </summary>
    Private Shared Function Received(ByVal unit As FtpServer, ByVal name As String) As String()
        Dim file As String = Path.Combine(unit.Root, "MX EAS", "Remote", name)
        ' Nothing when the file is absent, so Assert.Null can show that a unit received nothing.
        Return If(IO.File.Exists(file), IO.File.ReadAllLines(file), Nothing)
    End Function

    Private Sub Press(ByVal button As Button, ParamArray answers() As Object)
        ' Raises the button's click on the window's thread; the answers go to the dialogs the
        ' click opens, either as a DialogResult or as an Action(Of Form) that handles the box
        ' itself.
        program.OnWindowAnswering(Sub() program.Raise(button, "OnClick"), answers)
    End Sub

    ''' <summary>
    ''' The E-mail page filled in: two recipients, the SMTP server on this machine.
    ''' </summary>
    Private Sub UseMailServer()
        program.OnWindow(Sub()
                             form.txtFrom.Text = "server@example.com"
                             ' The two recipients are separated by a semicolon; the serial test
                             ' checks that a notice reaches both of them.
                             form.txtTo.Text = "ann@example.com;bob@example.com"
                             form.txtServer.Text = "127.0.0.1"
                         End Sub)
    End Sub

    ''' <summary>
    ''' Connects the serial EAS input to the near end of pair, which starts the timer that also
    ''' watches for alert files. The Serial page is taken off the window at start, so its
    ''' received-data box gets its handle here.
    ''' </summary>
    Private Sub Connect(ByVal pair As PtyPair)
        ' The instant send leaves data.txt in Settings, which the first tick would mail.
        File.Delete(FolderSettings & "\data.txt")
        program.OnWindow(Sub()
                             ' Reading Handle creates the box's handle; the assert exists only to
                             ' force that read.
                             Assert.NotEqual(IntPtr.Zero, form.txtDataRecieved.Handle)
                             form.cboCommPorts.Text = pair.Near
                         End Sub)
        program.Raise(form.cmdConnect, "OnClick")
        ' Clicking Connect opens the port named in the combo box, and the label confirms it, e.g.
        ' "<near> connected".
        Assert.Equal(pair.Near & " connected", form.lblMessage.Text)
    End Sub

    ''' <summary>
    ''' Sends text down the cable and hands it to the window as the port's DataReceived handler does;
    ''' Mono's SerialPort raises no DataReceived.
    ''' </summary>
    Private Sub Receive(ByVal pair As PtyPair, ByVal text As String)
        pair.Write(text)
        ' Waits until every byte sent is buffered, one byte per character of these texts, before
        ' updateTextBox reads them.
        RunningProgram.WaitFor(Function() form.SerialPort1.BytesToRead >= text.Length)
        program.OnWindow(AddressOf form.updateTextBox)
    End Sub

    <Fact>
    Public Sub InstantSendUploadsTheEventToEasUnitsAndRecordsIt()
        ' Both units use the alert login, but only Siren is marked as EAS, so only it should be
        ' sent to.
        Using alerted As FtpServer = NewUnit(AlertUser, AlertPassword), quiet As FtpServer = NewUnit(AlertUser, AlertPassword)
            program.AddPlayer("Siren", alerted.Host, eas:=True)
            program.AddPlayer("Quiet", quiet.Host)
            program.OnWindow(Sub()
                                 form.TabMainForm.SelectedTab = form.TabPage10
                                 form.TabEAS.SelectedTab = form.TabPage14
                                 form.lstEASEvents.SelectedItem = "TOR"
                                 form.txtUDTM.Text = "Take shelter" & vbCrLf & "now"
                                 form.txtDwell.Text = "30"
                             End Sub)

            ' OK answers the send's confirmation box.
            Press(form.btnEASSend, DialogResult.OK)

            Dim sent() As String = Received(alerted, "EASData.txt")
            Assert.Contains("@floff;TOR@end;", sent(0))
            ' Line breaks in the message are sent as backticks, so "Take shelter" and "now" arrive
            ' as "Take shelter`now", with the dwell on the next line.
            Assert.Equal({"Take shelter`now", "30"}, sent.Skip(1))
            Assert.Null(Received(quiet, "EASData.txt"))
            Assert.Contains(form.ListViewProcess.Items.Cast(Of ListViewItem)(), Function(item) item.SubItems(1).Text = "Finished sending the EASData.txt to " & alerted.Host)
            ' The send also records EVENT=TOR in data.txt; Connect deletes that file before the
            ' clock can mail it.
            Assert.Equal("EVENT=TOR", File.ReadLines(FolderSettings & "\data.txt").First())
            Assert.Equal("TOR", form.txtSubject.Text)

            program.OnWindow(Sub() form.chkInfinite.Checked = True)
            Press(form.btnEASSend, DialogResult.OK)
            ' With Infinite checked, 9999 is sent as the dwell and the dwell box is cleared.
            Assert.Equal("9999", Received(alerted, "EASData.txt")(2))
            Assert.Equal("", form.txtDwell.Text)
        End Using
    End Sub

    <Fact>
    Public Sub InstantSendWithoutAnEventAsksForOne()
        Dim shown As String = Nothing
        ' No event is selected, so the send should stop at a message box.
        program.OnWindow(Sub() form.lstEASEvents.SelectedIndex = -1)

        Press(form.btnEASSend, CType(Sub(box As Form)
                                         ' Reads the shown text from the message box's non-public
                                         ' msgbox_text field, then closes the box with OK.
                                         shown = CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box))
                                         box.DialogResult = DialogResult.OK
                                     End Sub, Action(Of Form)))

        Assert.Equal("Please select an event to send.", shown)
    End Sub

    <Fact>
    Public Sub TextSendUploadsTheMessage()
        Using unit As FtpServer = NewUnit(FtpServer.User, FtpServer.Password)
            program.AddPlayer("Board", unit.Host, eas:=True)
            program.OnWindow(Sub() form.txtMessage.Text = "Doors close at" & vbCrLf & "nine")

            Press(form.btnTextSend, DialogResult.OK)

            ' A text send uses 9999 as its dwell; the first line is skipped here.
            Assert.Equal({"Doors close at`nine", "9999"}, Received(unit, "EASData.txt").Skip(1))
        End Using
    End Sub

    <Fact>
    Public Sub BothStopButtonsUploadTheStopFile()
        Using unit As FtpServer = NewUnit(FtpServer.User, FtpServer.Password)
            program.AddPlayer("Halt", unit.Host, eas:=True)
            Dim stopFile As String = Path.Combine(unit.Root, "MX EAS", "Remote", "EASStop.txt")

            Press(form.btnEASStop, DialogResult.OK)
            Assert.Equal({"1"}, Received(unit, "EASStop.txt"))
            ' Deleting the file between presses shows that the second button uploads it again.
            File.Delete(stopFile)
            Press(form.btnStop, DialogResult.OK)
            Assert.Equal({"1"}, Received(unit, "EASStop.txt"))
        End Using
    End Sub

    <Fact>
    Public Sub SerialAlertIsSentAndMailedAndQueueOffClearsTheInput()
        Using unit As FtpServer = NewUnit(AlertUser, AlertPassword), mail As New MailSink(), pair As New PtyPair()
            program.AddPlayer("Horn", unit.Host, eas:=True)
            UseMailServer()
            Connect(pair)
            Try
                Receive(pair, Alert)

                ' Single requires exactly one notice for this alert.
                Dim notice As String = mail.Messages(1).Single()
                Assert.Contains("Subject: TORNADO WARNING" & vbLf, notice)
                Assert.Contains("TORNADO WARNING FOR TEST COUNTY HAS BEEN SENT AT", notice)
                Assert.Contains("ann@example.com", notice)
                Assert.Contains("bob@example.com", notice)
                ' The unit gets the raw serial data, followed by the alert's text.
                Assert.Equal({Alert, "TORNADO WARNING FOR TEST COUNTY"}, Received(unit, "EASData.txt"))

                Receive(pair, "@begin,91;")
                ' A partial alert stays in the received-data box.
                Assert.Equal("@begin,91;", form.txtDataRecieved.Text)
                Receive(pair, "@queue off;")
                ' "@queue off;" clears the box.
                RunningProgram.WaitFor(Function() form.txtDataRecieved.Text = "")
                Assert.Equal("", form.txtDataRecieved.Text)
                ' The completion entry must appear just once in the shared log up to this point.
                Assert.Single(form.ListViewProcess.Items.Cast(Of ListViewItem)(), Function(item) item.SubItems(1).Text = "Completed sending EAS serial data to all divisions.")

                ' A shorter message carries its text in whichever segment holds "@end".
                Const Flood As String = "@begin,91;FLOOD WARNING FOR TEST COUNTY@end;@queue on;"
                Receive(pair, Flood)
                Assert.Contains("FLOOD WARNING FOR TEST COUNTY HAS BEEN SENT AT", mail.Messages(2).Last())
                ' The shorter alert's text is taken from the segment holding "@end" and uploaded
                ' after the raw data.
                Assert.Equal({Flood, "FLOOD WARNING FOR TEST COUNTY"}, Received(unit, "EASData.txt"))
            Finally
                ' Disconnecting in Finally closes the port even when an assert fails, as later
                ' tests share this program.
                program.Raise(form.cmdDisconnect, "OnClick")
            End Try
            Assert.False(form.SerialPort1.IsOpen)
        End Using
    End Sub

    <Fact>
    Public Sub AlertFilesDroppedInSettingsAreSentMailedAndRemoved()
        ' The stop file goes to units logged into with FtpServer.User, and the alert file to units
        ' logged into with the alert login; both players are marked as EAS.
        Using alerted As FtpServer = NewUnit(AlertUser, AlertPassword), stopped As FtpServer = NewUnit(FtpServer.User, FtpServer.Password), mail As New MailSink(), pair As New PtyPair()
            program.AddPlayer("Beacon", alerted.Host, eas:=True)
            program.AddPlayer("Lamp", stopped.Host, eas:=True)
            UseMailServer()
            Connect(pair)
            Try
                ' The clock's ticks meet the file while its writer still holds it.
                Using writing As New StreamWriter(New FileStream(FolderSettings & "\EASData.txt", FileMode.Create, FileAccess.Write, FileShare.None))
                    writing.WriteLine(Alert)
                    ' Holds the unshared file open across at least two one-second ticks, so the
                    ' send must wait until the writer closes it.
                    Threading.Thread.Sleep(2500)
                    writing.WriteLine("TORNADO WARNING FOR TEST COUNTY")
                    writing.WriteLine("60")
                End Using
                RunningProgram.WaitFor(Function() Not File.Exists(FolderSettings & "\EASData.txt"))
                ' All three lines arrive, the dwell of 60 included, so the file was read only
                ' after the writer closed it.
                Assert.Equal({Alert, "TORNADO WARNING FOR TEST COUNTY", "60"}, Received(alerted, "EASData.txt"))

                ' The stop file's text becomes both the uploaded stop file and the start of the
                ' notice, "Warning lifted at ...".
                File.WriteAllText(FolderSettings & "\EASStop.txt", "Warning lifted")
                Dim notice As String = mail.Messages(1).Single()
                Assert.Contains("Subject: EAS Event" & vbLf, notice)
                Assert.Contains("Warning lifted at ", notice)
                Assert.Equal({"Warning lifted"}, Received(stopped, "EASStop.txt"))
                Assert.False(File.Exists(FolderSettings & "\EASStop.txt"))

                ' The EVENT line gives the notice's subject and the BODY line its text.
                File.WriteAllLines(FolderSettings & "\data.txt", {"Monthly test", "EVENT=RMT", "BODY=Event RMT has been sent"})
                notice = mail.Messages(2).Last()
                Assert.Contains("Subject: RMT" & vbLf, notice)
                Assert.Contains("Event RMT has been sent", notice)
                ' The file is removed once it has been mailed, so the next tick does not mail it
                ' again.
                Assert.False(File.Exists(FolderSettings & "\data.txt"))
            Finally
                program.Raise(form.cmdDisconnect, "OnClick")
            End Try
        End Using
    End Sub
End Class
