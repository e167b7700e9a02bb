' Creates a new user section in Userlogin.ini under FolderWebData, with a player list, start page,
' user type and an RSA-encrypted password. Load fills the player tree and list, points the RSA key
' container at the machine store, and enables the playlist-editor option only when
' playlistsummary.aspx sits one level above the data folder. OK checks the input, rejects an
' existing username, gathers checked leaf players through GetCheckedNodes, derives page and type
' from the checkboxes, writes the keys and then updates the main form's user list. The checkbox
' handlers keep the playlist editor option apart from zone control and the admin roles, and the
' tree handler cascades check marks.
Imports System.IO
Imports System.Text
Imports System.Security.Cryptography
Public Class frmAddUser
    ''' <summary>
    ''' Accumulator shared with GetCheckedNodes, which only appends to it, so it must be cleared
    ''' before each walk.
    ''' </summary>
    Dim strCheckedNodes As String = String.Empty
    '****************************************************************
    '************************** ENCRYPTION **************************
    '****************************************************************
    Dim textbytes() As Byte
    Dim encryptedtextbytes() As Byte
    Dim TextToDecrypt As String
    Dim TextToEncrypt As String
    Dim decrypted As String
    Dim encrypted As String
    Dim encoder As New System.Text.UTF8Encoding
    ''' <summary>
    ''' Both encrypt and decrypt build their provider from these parameters, so they use the same
    ''' machine-store key pair; Load must set them before encrypt runs.
    ''' </summary>
    Dim cp As New CspParameters
    ''' <summary>
    ''' Set only in Load when the editor page exists; the zone and admin checkbox handlers do
    ''' nothing while it is False.
    ''' </summary>
    Dim blnPlaylistEditor As Boolean
    Private WithEvents objServerProcess As ServerProcess = ServerProcess.GetServerProcess

    Private Sub UserForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        InitializeComponent()
        objServerProcess.LoadNetworkStructureInfo(Me.tvPlayers, Me.lvPlayers)
        txtUser.Focus()
        Me.picUser.Image = My.Resources.user
        cp.Flags = CspProviderFlags.UseMachineKeyStore
        cp.KeyContainerName = "CryptKeyCon"

        Dim strFolder As String = FolderWebData
        ' Replace removes every "Data\" in the path, for example C:\Web\Data\ becomes C:\Web\.
        strFolder = strFolder.Replace("Data\", String.Empty)
        If File.Exists(strFolder & "playlistsummary.aspx") Then
            Me.chkPlaylistEditor.Enabled = True
            blnPlaylistEditor = True
        Else
            Me.chkPlaylistEditor.Enabled = False
        End If
    End Sub

    Public Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            If txtUser.Text = "" Or txtPassword.Text = "" Then
                MessageBox.Show("You must assign a username and password", "Insufficient Information", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Else
                Dim strUser As String = Me.txtUser.Text
                Dim strFile As String = FolderWebData & "Userlogin.ini"
                Dim ini As IniFile = New IniFile(strFile)
                ' The section name is the typed username, so a non-empty UserName value there
                ' means the user already exists.
                If ini.IniReadValue(strUser, "UserName").Length > 0 Then
                    MessageBox.Show("Username is already found", "Duplicate Username Found", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Else
                    Dim blnContinue As Boolean = True
                    If blnContinue = True Then
                        Dim strPlayer As String = ""
                        strCheckedNodes = String.Empty
                        ' The walk starts at the children of the first root node, so the root's
                        ' own check mark is never collected. An empty tree throws here, and the
                        ' Catch below reports it.
                        GetCheckedNodes(Me.tvPlayers.Nodes(0))
                        strPlayer = strCheckedNodes
                        ' Later tests override earlier ones. For example, EAS checked plus Zone4
                        ' checked with the single player "P1" ends as playlistsummary.aspx.
                        Dim strPage As String = ""
                        If Me.chkEAS.Checked = True Then
                            strPage = "eas.aspx"
                        Else
                            strPage = "dashboardpwd.aspx"
                        End If
                        If Me.chkPlaylistEditor.Checked = True Then
                            strPage = "playlistsummary.aspx"
                        End If
                        ' Zone4 only takes effect when the list holds no comma and is not "all",
                        ' which covers one player and also an empty list.
                        If Me.chkZone4.Checked = True And strPlayer <> "all" And strPlayer.Contains(",") = False Then
                            strPage = "playlistsummary.aspx"
                        End If
                        ' encrypt reads TextToEncrypt and leaves its result in the encrypted
                        ' field, so the assignment must come first.
                        Me.TextToEncrypt = txtPassword.Text : encrypt()
                        ini.IniWriteValue(strUser, "UserName", strUser)
                        ini.IniWriteValue(strUser, "UserPwd", encrypted)
                        ini.IniWriteValue(strUser, "Player", strPlayer)
                        ini.IniWriteValue(strUser, "Page", strPage)
                        If Me.chkPlaylistEditor.Checked = True Then
                            ini.IniWriteValue(strUser, "LocalZoneControl", "Editor")
                        Else
                            ' Stores the text of the Boolean, so non-editors get "True" or "False"
                            ' while editors get "Editor".
                            ini.IniWriteValue(strUser, "LocalZoneControl", chkZone4.Checked.ToString)
                        End If
                        ' Admin plus EAS admin gives "Admin, EASAdmin". Editor replaces either
                        ' role, EASUser applies only when no role was set, and Standard is the
                        ' fallback.
                        Dim strUserType As String = String.Empty
                        If Me.chkAdmin.Checked = True Then strUserType = "Admin"
                        If Me.chkEASAdmin.Checked = True Then
                            If strUserType.Length > 0 Then
                                strUserType &= ", EASAdmin"
                            Else
                                strUserType = "EASAdmin"
                            End If
                        End If
                        If Me.chkPlaylistEditor.Checked = True Then strUserType = "Editor"
                        If strUserType.Length = 0 And Me.chkEAS.Checked = True Then strUserType = "EASUser"
                        If strUserType.Length = 0 Then strUserType = "Standard"
                        ini.IniWriteValue(strUser, "UserType", strUserType)
                        ' Adding a user means the list is no longer empty, so the delete and
                        ' properties buttons are enabled.
                        objServerProcess.mMainForm.lstUsers.Items.Add(txtUser.Text)
                        objServerProcess.mMainForm.lstUsers.SelectedItem = txtUser.Text
                        objServerProcess.mMainForm.cmdDeleteUsers.Enabled = True
                        objServerProcess.mMainForm.cmdDeleteUser.Enabled = True
                        objServerProcess.mMainForm.cmdUserProperties.Enabled = True
                        subRemoveEmptyLines(strFile)
                        subAddEmptyLines(strFile, "UserType")
                        Me.Close()
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any failure, including a password too long for RSA, is shown as a message and the
            ' form stays open.
            MessageBox.Show(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' The password goes through UTF-8 bytes, then RSA with OAEP padding (the True argument), then
    ''' Base64. OAEP limits the input length according to the key size.
    ''' </summary>
    Public Sub encrypt()
        Dim rsa As New RSACryptoServiceProvider(cp)
        textbytes = encoder.GetBytes(TextToEncrypt)
        encryptedtextbytes = rsa.Encrypt(textbytes, True)
        encrypted = Convert.ToBase64String(encryptedtextbytes)
    End Sub
    ''' <summary>
    ''' Reverses encrypt, from Base64 through RSA OAEP to UTF-8. It works only with the same key
    ''' container that encrypted the value.
    ''' </summary>
    Public Sub decrypt()
        Dim rsa As New RSACryptoServiceProvider(cp)
        encryptedtextbytes = Convert.FromBase64String(TextToDecrypt)
        textbytes = rsa.Decrypt(encryptedtextbytes, True)
        decrypted = encoder.GetString(textbytes)
    End Sub

    ''' <summary>
    ''' Copies this node's state to every descendant, depth first.
    ''' </summary>
    Private Sub CheckChildNode(ByVal currNode As TreeNode)

        Dim currState As Boolean = currNode.Checked
        Dim childNode As TreeNode
        For Each childNode In currNode.Nodes
            childNode.Checked = currState
            CheckChildNode(childNode)
        Next
    End Sub
    ''' <summary>
    ''' A parent is checked only when all of its children are checked. The method then recurses
    ''' upward until it reaches a node with no parent.
    ''' </summary>
    Private Sub CheckParentNode(ByVal currNode As TreeNode)

        Dim ParentNode As TreeNode = currNode.Parent
        If ParentNode Is Nothing Then Exit Sub
        ParentNode.Checked = True
        Dim childNode As TreeNode
        For Each childNode In ParentNode.Nodes
            If childNode.Checked = False Then
                ParentNode.Checked = False
                Exit For
            End If
        Next

        CheckParentNode(ParentNode)
    End Sub
    ''' <summary>
    ''' Appends only checked leaves, in tree order. For example, checked leaves A and B under an
    ''' unchecked group give "A,B", and groups are never listed.
    ''' </summary>
    Private Sub GetCheckedNodes(ByVal n As TreeNode)
        Dim child As TreeNode
        For Each child In n.Nodes

            If child.Checked = True And child.Nodes.Count = 0 Then
                If strCheckedNodes.Length = 0 Then
                    strCheckedNodes = child.Text
                Else
                    strCheckedNodes &= "," & child.Text
                End If
            End If

            GetCheckedNodes(child)
        Next
    End Sub
    Private Sub tvPlayers_AfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvPlayers.AfterCheck
        ' Setting Checked inside the helpers would raise AfterCheck again, so the handler is
        ' detached while they run and attached again at the end.
        RemoveHandler tvPlayers.AfterCheck, AddressOf tvPlayers_AfterCheck

        CheckChildNode(e.Node)

        ' The parent is only recomputed when the node has siblings.
        If e.Node.Parent IsNot Nothing AndAlso e.Node.Parent.Nodes.Count > 1 Then
            CheckParentNode(e.Node)
        End If
        AddHandler tvPlayers.AfterCheck, AddressOf tvPlayers_AfterCheck
    End Sub

    Private Sub txtUser_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUser.Leave
        ' The field is cleared when subCheckIllegalChars returns True, which makes OK ask for a
        ' username again.
        If subCheckIllegalChars(Me.txtUser.Text) = True Then
            Me.txtUser.Text = ""
        End If
    End Sub
    Private Sub txtPassword_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPassword.Leave
        If subCheckIllegalChars(Me.txtPassword.Text) = True Then
            Me.txtPassword.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' For non-admins, checking Zone4 unchecks and disables the playlist editor option, and
    ''' unchecking Zone4 re-enables it.
    ''' </summary>
    Private Sub chkZone4_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkZone4.CheckedChanged
        If blnPlaylistEditor = False Then Exit Sub
        If Me.chkAdmin.Checked = False Then
            If Me.chkZone4.Checked = True Then
                Me.chkPlaylistEditor.Checked = False
                Me.chkPlaylistEditor.Enabled = False
            Else
                Me.chkPlaylistEditor.Enabled = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' This handler has no blnPlaylistEditor guard, but Load disables the checkbox when the page is
    ''' missing. Clearing the admin boxes below fires their own handlers.
    ''' </summary>
    Private Sub chkPlaylistEditor_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkPlaylistEditor.CheckedChanged
        If Me.chkAdmin.Checked = False Then
            If Me.chkPlaylistEditor.Checked = True Then
                Me.chkZone4.Checked = False
                Me.chkZone4.Enabled = False
            Else
                Me.chkZone4.Enabled = True
            End If
        End If
        If sender.checked = True Then
            Me.chkAdmin.Checked = False
            Me.chkEASAdmin.Checked = False
        End If
    End Sub
    ''' <summary>
    ''' Checking Admin unchecks the editor option, which in turn fires
    ''' chkPlaylistEditor_CheckedChanged.
    ''' </summary>
    Private Sub chkAdmin_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAdmin.CheckedChanged
        If blnPlaylistEditor = False Then Exit Sub
        If sender.checked = True Then
            Me.chkPlaylistEditor.Checked = False
        End If
    End Sub
    Private Sub chkEASAdmin_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkEASAdmin.CheckedChanged
        If blnPlaylistEditor = False Then Exit Sub
        If sender.checked = True Then
            Me.chkPlaylistEditor.Checked = False
        End If
    End Sub

End Class
