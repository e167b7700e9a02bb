Imports System.Reflection

''' <summary>
''' The Admin page's users, the E-mail page's SMTP authentication and overdue minutes, and the
''' overdue-player e-mail.
''' </summary>
Public Class UserAndMailTests
    Implements IClassFixture(Of RunningProgram)

    Private ReadOnly program As RunningProgram
    Private ReadOnly form As MainForm
    ''' <summary>
    ''' Texts of the message boxes answered with Acknowledge; xUnit makes a new instance for each
    ''' test, so the list starts empty in each.
    ''' </summary>
    Private ReadOnly shown As New List(Of String)

    Public Sub New(ByVal program As RunningProgram)
        Me.program = program
        form = program.Form
    End Sub

    Private Shared ReadOnly Property Users As IniFile
        Get
            Return New IniFile(FolderWebData & "Userlogin.ini")
        End Get
    End Property

    ''' <summary>
    ''' Decryption runs through shared module state: the input is set, decrypt is called and the
    ''' result read back, so two of these calls must not overlap.
    ''' </summary>
    Private Shared Function Decrypted(ByVal encryptedPassword As String) As String
        TextToDecrypt = encryptedPassword
        decrypt()
        Return ModFunctions.decrypted
    End Function

    ''' <summary>
    ''' An answer for a message box: its text is kept in shown, and OK closes it.
    ''' </summary>
    Private ReadOnly Property Acknowledge As Action(Of Form)
        Get
            Return Sub(box As Form)
                       ' The text is read from the box's private field msgbox_text; for a form
                       ' without that field GetField gives Nothing and the call throws.
                       shown.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
                       box.DialogResult = DialogResult.OK
                   End Sub
        End Get
    End Property

    ''' <summary>
    ''' A user written into Userlogin.ini and listed on the Admin page, as a start lists them.
    ''' </summary>
    Private Sub ListUser(ByVal name As String, ByVal password As String)
        ' Encryption uses the same kind of shared state as Decrypted: set the text, call encrypt,
        ' read encrypted.
        TextToEncrypt = password
        encrypt()
        Users.IniWriteValue(name, "UserName", name)
        Users.IniWriteValue(name, "UserPwd", encrypted)
        ' The list is refilled from the file and the user selected, since the Admin page's buttons
        ' act on the selected user.
        program.OnWindow(Sub()
                             form.lstUsers.Items.Clear()
                             form.subAddUsers()
                             form.lstUsers.SelectedItem = name
                         End Sub)
    End Sub

    <Fact>
    Public Sub AddUserWritesTheUserWithItsPlayersPageAndType()
        program.AddPlayer("UserDesk", "127.0.0.1")

        program.OnWindowAnswering(Sub() program.Raise(form.cmdAddUser, "OnClick"), CType(Sub(dialog As Form)
                                                                                              Dim adding As frmAddUser = CType(dialog, frmAddUser)
                                                                                              adding.txtUser.Text = "bea"
                                                                                              adding.txtPassword.Text = "Pass9word"
                                                                                              ' Ticks UserDesk among the children of the tree's
                                                                                              ' first node, which gives the user that player.
                                                                                              adding.tvPlayers.Nodes(0).Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = "UserDesk").Checked = True
                                                                                              ' chkEAS gives the Page eas.aspx and chkAdmin the
                                                                                              ' UserType Admin, as asserted below.
                                                                                              adding.chkEAS.Checked = True
                                                                                              adding.chkAdmin.Checked = True
                                                                                              adding.cmdOK.PerformClick()
                                                                                          End Sub, Action(Of Form)))

        Assert.Equal("Pass9word", Decrypted(Users.IniReadValue("bea", "UserPwd")))
        Assert.Equal("UserDesk", Users.IniReadValue("bea", "Player"))
        Assert.Equal("eas.aspx", Users.IniReadValue("bea", "Page"))
        Assert.Equal("Admin", Users.IniReadValue("bea", "UserType"))
        Assert.Equal("bea", form.lstUsers.SelectedItem)
    End Sub

    <Fact>
    Public Sub AddUserRefusesAnEmptyPasswordATakenNameAndAnIllegalCharacter()
        ListUser("cal", "Taken1")
        Dim adding As frmAddUser = Nothing
        Dim type As Action(Of String, String) = Sub(name, password)
                                                    adding.txtUser.Text = name
                                                    adding.txtPassword.Text = password
                                                    ' BeginInvoke queues the OK click to run after this
                                                    ' action returns instead of inside it, unlike the
                                                    ' direct PerformClick in the other tests; the
                                                    ' message box the refusal raises is then answered by
                                                    ' the next entry.
                                                    adding.BeginInvoke(New Action(AddressOf adding.cmdOK.PerformClick))
                                                End Sub

        ' The answers alternate: the add dialog is filled in, the box refusing it is acknowledged,
        ' and the same dialog comes up again; the one frmAddUser kept in adding serves every round
        ' until it is closed.
        program.OnWindowAnswering(Sub() program.Raise(form.cmdAddUser, "OnClick"),
                                  CType(Sub(dialog As Form)
                                            adding = CType(dialog, frmAddUser)
                                            type("dan", "")
                                        End Sub, Action(Of Form)), Acknowledge,
                                  CType(Sub(dialog As Form) type("cal", "Other2"), Action(Of Form)), Acknowledge,
                                  CType(Sub(dialog As Form) type("dan", New String("x"c, 200)), Action(Of Form)), Acknowledge,
                                  CType(Sub(dialog As Form)
                                            ' The illegal-character check runs when the name box
                                            ' is left, so OnLeave is raised by reflection instead
                                            ' of pressing OK; the box is then cleared, as asserted
                                            ' below.
                                            adding.txtUser.Text = "d@n"
                                            adding.BeginInvoke(New Action(Sub() GetType(Control).GetMethod("OnLeave", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(adding.txtUser, {EventArgs.Empty})))
                                        End Sub, Action(Of Form)), Acknowledge,
                                  CType(Sub(dialog As Form) adding.Close(), Action(Of Form)))

        ' A password too long to encrypt is refused with the reason.
        Assert.Equal(4, shown.Count)
        ' Only this third text is left open; the other three are matched exactly.
        Assert.NotEmpty(shown(2))
        Assert.Equal({"You must assign a username and password", "Username is already found", "The textbox cannot contain illegal characters"}, {shown(0), shown(1), shown(3)})
        Assert.Equal("", adding.txtUser.Text)
        ' An empty read means that no section for dan was written by any of the refused tries.
        Assert.Equal("", Users.IniReadValue("dan", "UserName"))
        ' The taken name's password is left as it was.
        Assert.Equal("Taken1", Decrypted(Users.IniReadValue("cal", "UserPwd")))
    End Sub

    <Fact>
    Public Sub UserPropertiesShowTheUserAndSaveItBack()
        ListUser("dora", "First3")
        Dim loaded As String = Nothing
        ' The network has exactly one player, which the user is not given.
        Dim players As List(Of String) = ServerProcess.GetServerProcess().cllPlayers
        Dim kept As String() = players.ToArray()
        program.OnWindow(Sub()
                             players.Clear()
                             players.Add("Only")
                         End Sub)

        Try
            program.OnWindowAnswering(Sub() program.Raise(form.cmdUserProperties, "OnClick"), CType(Sub(dialog As Form)
                                                                                                         Dim properties As frmUserProperties = CType(dialog, frmUserProperties)
                                                                                                         loaded = properties.txtPassword.Text
                                                                                                         properties.txtPassword.Text = "Second4"
                                                                                                         properties.cmdOK.PerformClick()
                                                                                                     End Sub, Action(Of Form)))
        Finally
            program.OnWindow(Sub()
                                 players.Clear()
                                 players.AddRange(kept)
                             End Sub)
        End Try

        ' The dialog shows the stored password decrypted, and OK saves the new one encrypted.
        Assert.Equal("First3", loaded)
        Assert.Equal("Second4", Decrypted(Users.IniReadValue("dora", "UserPwd")))
        ' Player stays empty because Only was not ticked.
        Assert.Equal("", Users.IniReadValue("dora", "Player"))

        ' A password that does not decrypt here is left to be typed again; the rights still load.
        ListUser("flo", "Third5")
        Users.IniWriteValue("flo", "UserPwd", "Zm9yZWlnbg==")
        Users.IniWriteValue("flo", "UserType", "Admin")
        Dim admin As Boolean = False
        program.OnWindowAnswering(Sub() program.Raise(form.cmdUserProperties, "OnClick"), CType(Sub(dialog As Form)
                                                                                                     Dim properties As frmUserProperties = CType(dialog, frmUserProperties)
                                                                                                     loaded = properties.txtPassword.Text
                                                                                                     admin = properties.chkAdmin.Checked
                                                                                                     properties.cmdCancel.PerformClick()
                                                                                                 End Sub, Action(Of Form)))
        Assert.Equal("", loaded)
        ' UserType Admin still shows as chkAdmin ticked, though the password did not load.
        Assert.True(admin)
    End Sub

    <Fact>
    Public Sub DeleteUserAndDeleteAllUsers()
        ListUser("eve", "Gone5")
        ' Delete User asks nothing and removes the selected user's section and its list entry.
        program.Raise(form.cmdDeleteUser, "OnClick")
        Assert.Equal("", Users.IniReadValue("eve", "UserName"))
        Assert.DoesNotContain("eve", form.lstUsers.Items.Cast(Of String)())

        ListUser("fay", "Kept6")
        ' Delete All, once answered Yes, copies the file to Userlogin.bak.ini and leaves
        ' Userlogin.ini at zero bytes.
        program.OnWindowAnswering(Sub() program.Raise(form.cmdDeleteUsers, "OnClick"), DialogResult.Yes)
        Assert.Equal("fay", New IniFile(FolderWebData & "Userlogin.bak.ini").IniReadValue("fay", "UserName"))
        Assert.Equal(0, New FileInfo(FolderWebData & "Userlogin.ini").Length)
        Assert.Empty(form.lstUsers.Items)
    End Sub

    <Fact>
    Public Sub AuthenticationDialogRefusesAPortThatIsNotANumberAndKeepsItsValues()
        ' Three rounds of the same dialog: twenty is no number, and 99999999999, though all
        ' digits, is refused with the same text; 587 is then accepted.
        program.OnWindowAnswering(Sub() program.Raise(form.cmdAuthentication, "OnClick"),
                                  CType(Sub(dialog As Form)
                                            Dim server As frmMailServer = CType(dialog, frmMailServer)
                                            server.txtPort.Text = "twenty"
                                            server.BeginInvoke(New Action(AddressOf server.OK_Button.PerformClick))
                                        End Sub, Action(Of Form)), Acknowledge,
                                  CType(Sub(dialog As Form)
                                            Dim server As frmMailServer = CType(dialog, frmMailServer)
                                            server.txtPort.Text = "99999999999"
                                            server.BeginInvoke(New Action(AddressOf server.OK_Button.PerformClick))
                                        End Sub, Action(Of Form)), Acknowledge,
                                  CType(Sub(dialog As Form)
                                            Dim server As frmMailServer = CType(dialog, frmMailServer)
                                            server.txtPort.Text = "587"
                                            server.txtUsername.Text = "mailer"
                                            server.txtPassword.Text = "Mail7"
                                            server.chkSSL.Checked = True
                                            server.OK_Button.PerformClick()
                                        End Sub, Action(Of Form)))

        Assert.Equal({"Please enter a number", "Please enter a number"}, shown)
        ' OK stores the dialog's values in shared fields, which are read directly here.
        Assert.Equal(587, intPort)
        Assert.Equal("mailer", strUsername)
        Assert.Equal("Mail7", strPassword)
        Assert.True(blnSSL)
    End Sub

    <Fact>
    Public Sub OverdueMinutesAreWrittenToTheServerIni()
        program.OnWindow(Sub() form.updnEmail.Value = 7)
        ' The minutes are written when the box is left, so OnLeave is raised after the value is
        ' set.
        program.Raise(form.updnEmail, "OnLeave")

        Dim root As String = ServerProcess.GetServerProcess().mNetworkStructure.RootDivision.Name
        ' The server's own INI lies straight in FolderEIZPlayer, named after the root, unlike a
        ' player's, which sits in a folder of its own.
        Assert.Equal("7", GetValueFromINIFile(FolderEIZPlayer & "\" & root & ".INI", "Setting", "ResponseOverdueTime"))
    End Sub

    <Fact>
    Public Sub AnOverduePlayerIsMailedAtTheClocksStatusSweep()
        Using mail As New MailSink()
            Dim late As NetworkSubdivision = program.AddPlayer("Late", "127.0.0.1")
            Dim setting As New IniFile(FolderEIZPlayer & "\Late\" & late.MachineID & ".INI")
            ' A last check-in two hours back, with an upload frequency of 10, lies well past the
            ' expected time plus the 30 overdue minutes set below.
            setting.IniWriteValue("Setting", "LastCheckInTime", Now.AddHours(-2).ToString())
            setting.IniWriteValue("Setting", "UploadFrequency", "10")
            program.OnWindow(Sub()
                                 form.updnEmail.Value = 30
                                 form.txtFrom.Text = "server@example.com"
                                 form.txtTo.Text = "ann@example.com"
                                 form.txtServer.Text = "127.0.0.1"
                                 ' Subject and message are left empty; the notice then carries the
                                 ' subject and sentence asserted below.
                                 form.txtSubject.Text = ""
                                 form.txtMessage.Text = ""
                             End Sub)
            program.Raise(form.updnEmail, "OnLeave")
            ' The clock ticks once a second and sweeps once per overdue time; its count is set to that.
            program.ClockCount = 30 * 60

            ' Single fails the test unless Messages(1) holds exactly one notice.
            Dim notice As String = mail.Messages(1).Single()
            ' The line feed after the subject checks that nothing follows it on its header line.
            Assert.Contains("Subject: Player Response Overdue" & vbLf, notice)
            Assert.Contains("To: ann@example.com", notice)
            Assert.Contains("Player " & late.MachineID & " has not checked in for over 30 minutes beyond the expected time.", notice)
        End Using
    End Sub
End Class
