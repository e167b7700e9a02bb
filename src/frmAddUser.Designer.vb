Partial Class frmAddUser
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAddUser))
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.lblUser = New System.Windows.Forms.Label()
        Me.lblPassword = New System.Windows.Forms.Label()
        Me.txtUser = New System.Windows.Forms.TextBox()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.lvPlayers = New System.Windows.Forms.ListView()
        Me.lblAccess = New System.Windows.Forms.Label()
        Me.tvPlayers = New System.Windows.Forms.TreeView()
        Me.chkZone4 = New System.Windows.Forms.CheckBox()
        Me.chkEAS = New System.Windows.Forms.CheckBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.chkPlaylistEditor = New System.Windows.Forms.CheckBox()
        Me.chkAdmin = New System.Windows.Forms.CheckBox()
        Me.chkEASAdmin = New System.Windows.Forms.CheckBox()
        Me.picUser = New System.Windows.Forms.PictureBox()
        Me.fraUserType = New System.Windows.Forms.GroupBox()
        CType(Me.picUser, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraUserType.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.cmdOK.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.Location = New System.Drawing.Point(85, 377)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 0
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.Location = New System.Drawing.Point(166, 377)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'lblUser
        '
        Me.lblUser.AutoSize = True
        Me.lblUser.Location = New System.Drawing.Point(11, 15)
        Me.lblUser.Name = "lblUser"
        Me.lblUser.Size = New System.Drawing.Size(59, 13)
        Me.lblUser.TabIndex = 3
        Me.lblUser.Text = "Username:"
        '
        'lblPassword
        '
        Me.lblPassword.AutoSize = True
        Me.lblPassword.Location = New System.Drawing.Point(11, 46)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(57, 13)
        Me.lblPassword.TabIndex = 4
        Me.lblPassword.Text = "Password:"
        '
        'txtUser
        '
        Me.txtUser.Location = New System.Drawing.Point(74, 12)
        Me.txtUser.Name = "txtUser"
        Me.txtUser.Size = New System.Drawing.Size(160, 21)
        Me.txtUser.TabIndex = 5
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(74, 43)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(160, 21)
        Me.txtPassword.TabIndex = 6
        '
        'lvPlayers
        '
        Me.lvPlayers.CheckBoxes = True
        Me.lvPlayers.Location = New System.Drawing.Point(143, 70)
        Me.lvPlayers.Name = "lvPlayers"
        Me.lvPlayers.Size = New System.Drawing.Size(169, 119)
        Me.lvPlayers.TabIndex = 8
        Me.lvPlayers.UseCompatibleStateImageBehavior = False
        Me.lvPlayers.Visible = False
        '
        'lblAccess
        '
        Me.lblAccess.AutoSize = True
        Me.lblAccess.Location = New System.Drawing.Point(12, 85)
        Me.lblAccess.Name = "lblAccess"
        Me.lblAccess.Size = New System.Drawing.Size(201, 13)
        Me.lblAccess.TabIndex = 11
        Me.lblAccess.Text = "This user can view the following players:"
        '
        'tvPlayers
        '
        Me.tvPlayers.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.tvPlayers.CheckBoxes = True
        Me.tvPlayers.Location = New System.Drawing.Point(12, 101)
        Me.tvPlayers.Name = "tvPlayers"
        Me.tvPlayers.Size = New System.Drawing.Size(300, 129)
        Me.tvPlayers.TabIndex = 13
        Me.ToolTip1.SetToolTip(Me.tvPlayers, "Select Network Server to check/uncheck all players")
        '
        'chkZone4
        '
        Me.chkZone4.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.chkZone4.AutoSize = True
        Me.chkZone4.Location = New System.Drawing.Point(21, 331)
        Me.chkZone4.Name = "chkZone4"
        Me.chkZone4.Size = New System.Drawing.Size(168, 17)
        Me.chkZone4.TabIndex = 14
        Me.chkZone4.Text = "User can control local content"
        Me.chkZone4.UseVisualStyleBackColor = True
        '
        'chkEAS
        '
        Me.chkEAS.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.chkEAS.AutoSize = True
        Me.chkEAS.Location = New System.Drawing.Point(21, 354)
        Me.chkEAS.Name = "chkEAS"
        Me.chkEAS.Size = New System.Drawing.Size(172, 17)
        Me.chkEAS.TabIndex = 15
        Me.chkEAS.Text = "User can access EAS functions"
        Me.chkEAS.UseVisualStyleBackColor = True
        '
        'chkPlaylistEditor
        '
        Me.chkPlaylistEditor.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.chkPlaylistEditor.AutoSize = True
        Me.chkPlaylistEditor.Location = New System.Drawing.Point(6, 66)
        Me.chkPlaylistEditor.Name = "chkPlaylistEditor"
        Me.chkPlaylistEditor.Size = New System.Drawing.Size(90, 17)
        Me.chkPlaylistEditor.TabIndex = 16
        Me.chkPlaylistEditor.Text = "Playlist Editor"
        Me.ToolTip1.SetToolTip(Me.chkPlaylistEditor, "A Playlist Editor creates and maintains playlists")
        Me.chkPlaylistEditor.UseVisualStyleBackColor = True
        '
        'chkAdmin
        '
        Me.chkAdmin.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.chkAdmin.AutoSize = True
        Me.chkAdmin.Location = New System.Drawing.Point(6, 20)
        Me.chkAdmin.Name = "chkAdmin"
        Me.chkAdmin.Size = New System.Drawing.Size(90, 17)
        Me.chkAdmin.TabIndex = 17
        Me.chkAdmin.Text = "Administrator"
        Me.ToolTip1.SetToolTip(Me.chkAdmin, "An Administrator has full permissions for Traffic Manager")
        Me.chkAdmin.UseVisualStyleBackColor = True
        '
        'chkEASAdmin
        '
        Me.chkEASAdmin.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.chkEASAdmin.AutoSize = True
        Me.chkEASAdmin.Location = New System.Drawing.Point(6, 43)
        Me.chkEASAdmin.Name = "chkEASAdmin"
        Me.chkEASAdmin.Size = New System.Drawing.Size(112, 17)
        Me.chkEASAdmin.TabIndex = 18
        Me.chkEASAdmin.Text = "EAS Administrator"
        Me.ToolTip1.SetToolTip(Me.chkEASAdmin, "An EAS Administrator creates and maintains Emergency Alerts")
        Me.chkEASAdmin.UseVisualStyleBackColor = True
        '
        'picUser
        '
        Me.picUser.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picUser.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.picUser.Image = Global.DalreNor.TalvaZa.Server.My.Resources.Resources.user
        Me.picUser.InitialImage = Nothing
        Me.picUser.Location = New System.Drawing.Point(253, 12)
        Me.picUser.Name = "picUser"
        Me.picUser.Size = New System.Drawing.Size(48, 48)
        Me.picUser.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.picUser.TabIndex = 12
        Me.picUser.TabStop = False
        '
        'fraUserType
        '
        Me.fraUserType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraUserType.Controls.Add(Me.chkAdmin)
        Me.fraUserType.Controls.Add(Me.chkEASAdmin)
        Me.fraUserType.Controls.Add(Me.chkPlaylistEditor)
        Me.fraUserType.Location = New System.Drawing.Point(15, 236)
        Me.fraUserType.Name = "fraUserType"
        Me.fraUserType.Size = New System.Drawing.Size(297, 86)
        Me.fraUserType.TabIndex = 21
        Me.fraUserType.TabStop = False
        Me.fraUserType.Text = "User Type"
        '
        'frmAddUser
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(325, 412)
        Me.Controls.Add(Me.fraUserType)
        Me.Controls.Add(Me.chkEAS)
        Me.Controls.Add(Me.chkZone4)
        Me.Controls.Add(Me.tvPlayers)
        Me.Controls.Add(Me.picUser)
        Me.Controls.Add(Me.lblAccess)
        Me.Controls.Add(Me.lvPlayers)
        Me.Controls.Add(Me.txtPassword)
        Me.Controls.Add(Me.txtUser)
        Me.Controls.Add(Me.lblPassword)
        Me.Controls.Add(Me.lblUser)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximumSize = New System.Drawing.Size(341, 540)
        Me.MinimumSize = New System.Drawing.Size(341, 400)
        Me.Name = "frmAddUser"
        Me.Text = "Add User"
        CType(Me.picUser, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraUserType.ResumeLayout(False)
        Me.fraUserType.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents lblUser As System.Windows.Forms.Label
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents lvPlayers As System.Windows.Forms.ListView
    Friend WithEvents lblAccess As System.Windows.Forms.Label
    Friend WithEvents picUser As System.Windows.Forms.PictureBox
    Friend WithEvents tvPlayers As System.Windows.Forms.TreeView
    Friend WithEvents chkZone4 As System.Windows.Forms.CheckBox
    Friend WithEvents chkEAS As System.Windows.Forms.CheckBox
    Public WithEvents txtUser As System.Windows.Forms.TextBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents chkPlaylistEditor As System.Windows.Forms.CheckBox
    Friend WithEvents chkAdmin As System.Windows.Forms.CheckBox
    Friend WithEvents chkEASAdmin As System.Windows.Forms.CheckBox
    Friend WithEvents fraUserType As System.Windows.Forms.GroupBox
End Class
