' Edits one web login account in the Userlogin.ini file under the web data folder, using a player
' tree filled by the shared server process object. On load, the dialog reads the selected user's
' keys and decrypts the stored password with an RSA key held in a machine key container. It then
' sets the text boxes, role check boxes and checked player nodes to match. OK encrypts the
' password again and writes the user's section back through IniFile, turning the check boxes into
' Page, Player, LocalZoneControl and UserType values that the loader reads back the same way. Tree
' and check box handlers keep parent and child nodes consistent and keep the playlist editor role
' apart from the admin and local zone roles.
Option Explicit On 

Imports System
Imports System.IO
Imports System.IO.Directory
Imports System.IO.File
Imports System.Security
Imports System.Security.Cryptography
Imports System.Text
Imports DalreNor.TalvaZa.Server.ModFunctions
Imports DalreNor.TalvaZa.Server.ModVariables


Public Class frmUserProperties
    ''' <summary>
    ''' Accumulators filled by GetCheckedNodes and GetCheckedNodeCount; subReplaceUser resets both
    ''' before each walk, so their values only hold for the walk that just ran.
    ''' </summary>
    Dim strCheckedNodes As String = String.Empty
    Dim intCheckedNodes As Integer = 0
    ''' <summary>
    ''' Shared buffers for encrypt and decrypt: encrypt reads TextToEncrypt and leaves Base64 text
    ''' in encrypted, and decrypt reads TextToDecrypt and leaves plain text in decrypted, so callers
    ''' set the input field, call the method, then read the output field.
    ''' </summary>
    Private textbytes() As Byte
    Private encryptedtextbytes() As Byte
    Private TextToDecrypt As String
    Private TextToEncrypt As String
    Private decrypted As String
    Private encrypted As String
    Dim encoder As New UTF8Encoding
    ''' <summary>
    ''' Names the persistent machine-level key container, so the same RSA key pair is found on every
    ''' run and passwords saved earlier can still be decrypted.
    ''' </summary>
    Private cp As New CspParameters
    ''' <summary>
    ''' True only when the playlist page exists; the role check box handlers do nothing while it is
    ''' False.
    ''' </summary>
    Private blnPlaylistEditor As Boolean

    ''' <summary>
    ''' Supplies the main form, with its user list, and the player collection used to decide when
    ''' every player is checked.
    ''' </summary>
    Private WithEvents objServerProcess As ServerProcess = ServerProcess.GetServerProcess()

    Private Sub UserForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strConfigPath As String
        InitializeComponent()
        Me.StartPosition = FormStartPosition.CenterParent
        ' The tree must be filled before subLoadForm, which marks nodes under tvPlayers.Nodes(0).
        objServerProcess.LoadNetworkStructureInfo(tvPlayers, lvPlayers)
        Me.Text = objServerProcess.mMainForm.lstUsers.SelectedItem.ToString & " Properties"
        txtUser.Text = objServerProcess.mMainForm.lstUsers.SelectedItem.ToString
        picUser.Image = My.Resources.user
        ' Set before subLoadForm because decrypt builds its RSA provider from these parameters.
        cp.Flags = CspProviderFlags.UseMachineKeyStore
        cp.KeyContainerName = "CryptKeyCon"
        ' Check for the existence of a playlist file, if it exists then set the flag
        ' to show the user that the user has the ability to edit and use playlsts for this
        ' account
        strConfigPath = FolderWebData
        ' Removes every "Data\" from the web data path, so the playlist page is looked for in the
        ' folder that remains.
        strConfigPath = strConfigPath.Replace("Data\", String.Empty)
        If System.IO.File.Exists(strConfigPath & "playlistsummary.aspx") = True Then
            chkPlaylistEditor.Enabled = True
            blnPlaylistEditor = True
        Else
            chkPlaylistEditor.Enabled = False
        End If
        subLoadForm(objServerProcess.mMainForm.lstUsers.SelectedItem.ToString)
    End Sub

    ''' <summary>
    ''' Reads Userlogin.ini line by line as key=value pairs, ignoring section headers, and applies
    ''' only the keys that follow the USERNAME line equal to strName. cnt counts the matched user's
    ''' keys, so every other case is skipped until the name is found. Reading stops at the next
    ''' USERNAME after the match, once cnt passes 6, or at end of file. The name comparison is
    ''' case-sensitive, but keys are compared in upper case.
    ''' </summary>
    Private Sub subLoadForm(ByVal strName As String)

        Try
            Dim blnFound As Boolean = False
            Dim strDevice As String = ""
            Dim cnt As Integer = 0
            Dim strLoginPath As String = FolderWebData & "Userlogin.ini"
            Dim values() As String = {}
            If System.IO.File.Exists(strLoginPath) = True Then
                Using objStreamReader As New StreamReader(strLoginPath)
                    Dim strLine As String = objStreamReader.ReadLine
                    Dim strKey As String
                    Dim strValue As String
                    While strLine IsNot Nothing And cnt <= 6
                        If InStr(strLine, "=") > 0 Then
                            strKey = Mid(strLine, 1, InStr(strLine, "=") - 1)
                            strValue = Mid(strLine, InStr(strLine, "=") + 1)
                            ' Stops at the next user's USERNAME line, so that user's keys are not
                            ' applied to this form.
                            If blnFound And UCase(strKey) = "USERNAME" Then Exit While
                            Select Case UCase(strKey)
                                Case "USERNAME"
                                    If strValue = strName Then
                                        cnt = cnt + 1
                                        txtUser.Text = strValue
                                        blnFound = True
                                    End If
                                Case "USERPWD"
                                    If cnt > 0 Then
                                        cnt = cnt + 1
                                        TextToDecrypt = strValue
                                        ' A password that does not decrypt leaves the box empty, to
                                        ' be typed again; the user's other keys are still loaded.
                                        Try
                                            decrypt()
                                            txtPassword.Text = decrypted
                                        Catch ex As CryptographicException
                                        Catch ex As FormatException
                                        End Try
                                    End If
                                Case "PLAYER"
                                    If cnt > 0 Then
                                        cnt = cnt + 1
                                        strDevice = strValue
                                        ' A list such as "P1, P2" is split and each trimmed name
                                        ' is checked wherever it appears in the tree. The single
                                        ' word "all", matched case-sensitively, checks every node.
                                        If strValue.Contains(",") = True Then
                                            values = strValue.Split(",".ToCharArray())
                                            Dim strThisValue As String
                                            For Each strThisValue In values
                                                SetCheckedNodes(tvPlayers.Nodes(0), Trim(strThisValue))
                                            Next
                                        ElseIf strDevice = "all" Then
                                            subCheckAllNodes(tvPlayers.Nodes(0))
                                        Else
                                            SetCheckedNodes(tvPlayers.Nodes(0), strDevice)
                                        End If
                                    End If
                                Case "PAGE"
                                    If cnt > 0 Then
                                        cnt = cnt + 1
                                        ' Any Page value containing eas.aspx marks the EAS box,
                                        ' matching the "eas.aspx" page written by subReplaceUser.
                                        If strValue.Contains("eas.aspx") = True Then
                                            chkEAS.Checked = True
                                        End If
                                    End If
                                Case "LOCALZONECONTROL"
                                    If cnt > 0 Then
                                        cnt = cnt + 1
                                        ' "True" is what Boolean.ToString writes for a checked
                                        ' local zone box, and "Editor" is written instead when the
                                        ' playlist editor role was saved.
                                        If strValue = "True" Then
                                            chkZone4.Checked = True
                                        End If
                                        If strValue = "Editor" Then
                                            chkPlaylistEditor.Checked = True
                                        End If
                                    End If
                                Case "USERTYPE"
                                    If cnt > 0 Then
                                        cnt = cnt + 1
                                        ' Each value here is one that subReplaceUser can write;
                                        ' "Standard" leaves every role box clear.
                                        Select Case strValue
                                            Case "Admin"
                                                chkAdmin.Checked = True
                                            Case "EASAdmin"
                                                chkEASAdmin.Checked = True
                                                chkEAS.Checked = True
                                            Case "Admin, EASAdmin"
                                                chkAdmin.Checked = True
                                                chkEASAdmin.Checked = True
                                                chkEAS.Checked = True
                                            Case "EASUser"
                                                chkEAS.Checked = True
                                            Case "Editor"
                                                chkPlaylistEditor.Checked = True
                                            Case "Standard"
                                        End Select
                                    End If
                            End Select
                        End If
                        strLine = objStreamReader.ReadLine
                    End While
                End Using
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Encrypts with OAEP padding (the True argument), so each call gives different Base64 text for
    ''' the same password, and only this key container can decrypt it.
    ''' </summary>
    Public Sub encrypt()
        Dim RSA As New RSACryptoServiceProvider(cp)
        textbytes = encoder.GetBytes(TextToEncrypt)
        encryptedtextbytes = RSA.Encrypt(textbytes, True)
        encrypted = Convert.ToBase64String(encryptedtextbytes)
    End Sub

    ''' <summary>
    ''' Throws FormatException when TextToDecrypt is not Base64, and CryptographicException when the
    ''' key or padding does not match; subLoadForm catches both.
    ''' </summary>
    Public Sub decrypt()
        Dim RSA As New RSACryptoServiceProvider(cp)
        encryptedtextbytes = Convert.FromBase64String(TextToDecrypt)
        textbytes = RSA.Decrypt(encryptedtextbytes, True)
        decrypted = encoder.GetString(textbytes)
    End Sub

    Public Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        Try
            ' Runs before the file check so that an incomplete form never touches Userlogin.ini;
            ' either box may have been cleared by its Leave handler.
            If txtUser.Text = "" Or txtPassword.Text = "" Then
                MessageBox.Show("You must assign a username and password", "Insufficient Information", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            Dim strFilename As String
            Dim strUserName As String
            strFilename = FolderWebData & "Userlogin.ini"
            If blnIsFileOpen(strFilename) = True Then Exit Sub
            ' The name saved comes from the window title set at load, not from txtUser. For the
            ' title "alice Properties", InStr gives 6, Substring(0, 6) is "alice " and the Trim
            ' below leaves "alice".
            strUserName = Text.Substring(0, InStr(Text, " "))
            subReplaceUser(strFilename, strUserName.Trim)
            ' Rebuilds the main form's user list so it shows the saved account before the dialog
            ' closes.
            objServerProcess.mMainForm.lstUsers.Items.Clear()
            objServerProcess.mMainForm.subAddUsers()
            objServerProcess.mMainForm.lstUsers.SelectedIndex = intIndex
            Me.Close()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    'The CheckChildNode procedure receives a node in the treeview.
    'It checks whether the node is checked, and then checks all
    'child nodes accordingly.
    Private Sub CheckChildNode(ByVal currNode As TreeNode)
        ' Copies the node's state down through every descendant, depth first; each child
        ' assignment would raise AfterCheck again if the handler were still attached.
        Dim newState As Boolean
        newState = currNode.Checked
        Dim node As TreeNode
        For Each node In currNode.Nodes
            node.Checked = newState
            CheckChildNode(node)
        Next
    End Sub

    ''' <summary>
    ''' Walks up to the root, checking each parent only when all of its children are checked. For
    ''' example, unchecking one of three players under a group unchecks the group and every ancestor
    ''' above it.
    ''' </summary>
    Private Sub CheckParentNode(ByVal currNode As TreeNode)
        Dim parent As TreeNode = currNode.Parent
        If parent Is Nothing Then
            Return
        End If
        ' Assume all child nodes are checked
        parent.Checked = True
        For Each node As TreeNode In parent.Nodes
            If Not node.Checked Then
                ' If any node is unchecked, parent should be unchecked
                parent.Checked = False
                Exit For
            End If
        Next

        ' Recursive call to check parent nodes
        CheckParentNode(parent)

    End Sub

    Private Sub tvPlayers_AfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvPlayers.AfterCheck
        ' Disable event triggering processing
        RemoveHandler tvPlayers.AfterCheck, New TreeViewEventHandler(AddressOf tvPlayers_AfterCheck)
        'Whenever the user checks/unchecks a checkbox,
        'we want the checkbox to apply to all child nodes.
        'In addition, we also want the parent checkbox
        'to be checked if all child checkboxes are checked.
        'The CheckChildNode method does all the work recursively

        CheckChildNode(e.Node)
        If e.Node.Parent IsNot Nothing Then
            If e.Node.Parent.Nodes.Count >= 1 Then
                CheckParentNode(e.Node)
            End If
        End If

        ' Enable event triggering processing
        AddHandler tvPlayers.AfterCheck, New TreeViewEventHandler(AddressOf tvPlayers_AfterCheck)

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Depth first, so names appear in tree order; n itself is never added, only its checked
    ''' descendants that have no children. For a group holding checked P1 and P2 and an unchecked
    ''' P3, the result is "P1,P2".
    ''' </summary>
    Private Sub GetCheckedNodes(ByVal n As TreeNode)
        'This procedure will build a comma delimited list
        'of only leaf nodes (no children)
        Dim nextnode As TreeNode
        For Each nextnode In n.Nodes
            If nextnode.Checked = True And nextnode.Nodes.Count = 0 Then
                'At this point, the node is a leaf and is checked
                If strCheckedNodes.Length = 0 Then
                    strCheckedNodes = nextnode.Text
                Else
                    strCheckedNodes += "," & nextnode.Text
                End If

            End If
            'Now cycle through all child nodes
            GetCheckedNodes(nextnode)
        Next
    End Sub

    ''' <summary>
    ''' Unlike GetCheckedNodes, this counts n itself and checked group nodes as well as leaves.
    ''' </summary>
    Private Sub GetCheckedNodeCount(ByVal n As TreeNode)
        If n.Checked = True Then
            intCheckedNodes += 1
        End If
        Dim nextnode As TreeNode
        For Each nextnode In n.Nodes
            GetCheckedNodeCount(nextnode)
        Next
    End Sub

    ''' <summary>
    ''' Matches by exact text at any depth below n, so every node carrying the name is checked, and
    ''' each check cascades through AfterCheck.
    ''' </summary>
    Private Sub SetCheckedNodes(ByVal n As TreeNode, ByVal strName As String)
        Dim nextnode As TreeNode
        For Each nextnode In n.Nodes
            'Here, we want to set these nodes to Checked = True
            If nextnode.Text = strName Then
                nextnode.Checked = True
            End If
            SetCheckedNodes(nextnode, strName)

        Next

    End Sub

    ''' <summary>
    ''' Checks the root too, so the whole tree shows as selected when the stored Player value is
    ''' "all".
    ''' </summary>
    Private Sub subCheckAllNodes(ByVal objNode As TreeNode)
        objNode.Checked = True
        For Each tn As TreeNode In objNode.Nodes
            tn.Checked = True
            subCheckAllNodes(tn)
        Next
    End Sub


    ''' <summary>
    ''' Builds each stored value from the form and writes it into the section named strUserName,
    ''' with one IniWriteValue call per key. Page defaults to dashboardpwd.aspx, becomes eas.aspx
    ''' when the EAS box is checked, and becomes playlistsummary.aspx for the editor role or for
    ''' local zone control with at most one named player.
    ''' </summary>
    Private Sub subReplaceUser(ByVal strFilename As String, ByVal strUserName As String)

        Try
            Dim tempfile As String = Path.GetTempFileName
            Dim sw As New StreamWriter(tempfile)
            Dim strDevice As String = ""
            Dim cnt As Integer = 0
            Dim strCurrPlayer As String = ""
            Dim strPage As String
            Dim strPlayers As String
            Dim strUserType As String
            Dim values() As String

            strPage = ""
            If chkEAS.Checked = True Then
                strPage = "eas.aspx"
            Else
                strPage = "dashboardpwd.aspx"
            End If
            strPlayers = ""

            strCheckedNodes = String.Empty
            intCheckedNodes = 0
            ' Only leaf names are stored; group nodes are rebuilt on load by the parent check
            ' logic.
            GetCheckedNodes(tvPlayers.Nodes(0))
            GetCheckedNodeCount(tvPlayers.Nodes(0))
            strPlayers = strCheckedNodes
            values = New String() {}
            values = strPlayers.Split(",".ToCharArray())
            ' When every player is checked, the list is stored as "all" instead of the names. An
            ' empty list, which splits into one empty name, has no player checked.
            If strPlayers <> "" And values.Length = objServerProcess.cllPlayers.Count Then
                strPlayers = "all"
            End If
            If strPlayers.EndsWith(",") Then
                strPlayers = strPlayers.Remove(Len(strPlayers) - 2, 2)
            ElseIf strPlayers.StartsWith(",") Then
                strPlayers = strPlayers.Remove(0, 1)
            End If
            If chkPlaylistEditor.Checked = True Then
                strPage = "playlistsummary.aspx"
                ' An editor account is saved with no players, whatever is checked in the tree.
                strPlayers = ""
            End If
            ' Contains(",") is False for an empty list too, so local zone control with zero or one
            ' player also switches to the playlist page.
            If chkZone4.Checked = True And strPlayers <> "all" And strPlayers.Contains(",") = False Then strPage = "playlistsummary.aspx"


            Dim config As New IniFile(strFilename)
            TextToEncrypt = txtPassword.Text
            ' Runs before the writes so that encrypted holds the Base64 form of the current
            ' password text.
            encrypt()
            config.IniWriteValue(strUserName, "UserName", strUserName)
            config.IniWriteValue(strUserName, "UserPwd", encrypted)
            config.IniWriteValue(strUserName, "Player", strPlayers)
            config.IniWriteValue(strUserName, "Page", strPage)
            If chkPlaylistEditor.Checked = True Then
                config.IniWriteValue(strUserName, "LocalZoneControl", "Editor")
            Else
                config.IniWriteValue(strUserName, "LocalZoneControl", chkZone4.Checked.ToString)
            End If
            ' Admin and EAS admin combine as "Admin, EASAdmin", the exact string subLoadForm
            ' matches. Editor replaces any other role, and EASUser or Standard apply only when no
            ' role has been set yet. For example, Admin plus EAS checked gives "Admin".
            strUserType = String.Empty
            If chkAdmin.Checked = True Then
                strUserType = "Admin"
            End If
            If chkEASAdmin.Checked = True Then
                If strUserType.Length > 0 Then
                    strUserType &= ", EASAdmin"
                Else
                    strUserType = "EASAdmin"
                End If
            End If
            If chkPlaylistEditor.Checked = True Then
                strUserType = "Editor"
            End If
            If strUserType.Length = 0 And chkEAS.Checked = True Then
                strUserType = "EASUser"
            End If
            If strUserType.Length = 0 Then
                strUserType = "Standard"
            End If
            config.IniWriteValue(strUserName, "UserType", strUserType)
        Catch ex As Exception
            ' The caller keeps the dialog open and shows why.
            Throw
        End Try
    End Sub

    Private Sub txtUser_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUser.Leave
        ' Clearing the box makes the empty-field check in cmdOK_Click refuse the save until a new
        ' value is typed.
        If subCheckIllegalChars(txtUser.Text) = True Then
            txtUser.Text = ""
        End If
    End Sub

    Private Sub txtPassword_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPassword.Leave
        If subCheckIllegalChars(txtPassword.Text) = True Then
            txtPassword.Text = ""
        End If
    End Sub

    Private Sub chkZone4_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkZone4.CheckedChanged
        ' Checking local zone control while admin is set unchecks and locks the editor role;
        ' unchecking it unlocks the editor role again.
        If blnPlaylistEditor = False Then Exit Sub
        If chkAdmin.Checked = True Then
            If chkZone4.Checked = True Then
                chkPlaylistEditor.Checked = False
                chkPlaylistEditor.Enabled = False
            Else
                chkPlaylistEditor.Enabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Checking the editor role clears both admin roles. When admin was set, it also clears and
    ''' locks local zone control first, and those changes raise the other role handlers in turn.
    ''' </summary>
    Private Sub chkPlaylistEditor_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkPlaylistEditor.CheckedChanged
        If chkAdmin.Checked = True Then
            If chkPlaylistEditor.Checked = True Then
                chkZone4.Checked = False
                chkZone4.Enabled = False
            Else
                chkZone4.Enabled = True
            End If
        End If
        If sender.checked Then
            chkAdmin.Checked = False
            chkEASAdmin.Checked = False
        End If
    End Sub

    Private Sub chkAdmin_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAdmin.CheckedChanged
        If blnPlaylistEditor = False Then Exit Sub
        ' Unchecking the editor here raises chkPlaylistEditor_CheckedChanged, which sees admin
        ' checked and the editor clear, so it enables local zone control again.
        If sender.checked Then
            chkPlaylistEditor.Checked = False
        End If
    End Sub

    Private Sub chkEASAdmin_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkEASAdmin.CheckedChanged
        If blnPlaylistEditor = False Then Exit Sub
        ' Same rule as admin: the EAS admin role cannot be held together with the playlist editor
        ' role.
        If sender.checked Then
            chkPlaylistEditor.Checked = False
        End If
    End Sub

End Class
