Option Strict On
Option Explicit On 

Partial Class frmSelectDivision
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    '''<summary>
    ''' Dispose override
    '''</summary>
    '''<remarks>
    ''' In the dispose method, add any custom code that is required to properly
    ''' dispose of unmanaged resources.
    '''</remarks>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer = Nothing

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    '''<summary>
    ''' Initialize the component.
    ''' Warning!
    ''' DO NOT modify the contents of this procedure with the code editor. 
    ''' If you do, Windows Form Designer may not be able to load this form, 
    ''' or design-time support may be unavailable.
    '''</summary>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSelectDivision))
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.lblSelect = New System.Windows.Forms.Label
        Me.tvPlayers = New System.Windows.Forms.TreeView
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.lvPlayers = New System.Windows.Forms.ListView
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.cmdOK.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.Location = New System.Drawing.Point(85, 327)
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
        Me.cmdCancel.Location = New System.Drawing.Point(166, 327)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'lblSelect
        '
        Me.lblSelect.AutoSize = True
        Me.lblSelect.Location = New System.Drawing.Point(12, 10)
        Me.lblSelect.Name = "lblSelect"
        Me.lblSelect.Size = New System.Drawing.Size(135, 13)
        Me.lblSelect.TabIndex = 11
        Me.lblSelect.Text = "Select the desired division:"
        '
        'tvPlayers
        '
        Me.tvPlayers.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tvPlayers.CheckBoxes = True
        Me.tvPlayers.Location = New System.Drawing.Point(12, 26)
        Me.tvPlayers.Name = "tvPlayers"
        Me.tvPlayers.Size = New System.Drawing.Size(300, 261)
        Me.tvPlayers.TabIndex = 13
        Me.ToolTip1.SetToolTip(Me.tvPlayers, "Select Network Server to check/uncheck all players")
        '
        'lvPlayers
        '
        Me.lvPlayers.Location = New System.Drawing.Point(192, 10)
        Me.lvPlayers.Name = "lvPlayers"
        Me.lvPlayers.Size = New System.Drawing.Size(121, 97)
        Me.lvPlayers.TabIndex = 14
        Me.lvPlayers.UseCompatibleStateImageBehavior = False
        Me.lvPlayers.Visible = False
        '
        'frmSelectDivision
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(324, 362)
        Me.Controls.Add(Me.tvPlayers)
        Me.Controls.Add(Me.lvPlayers)
        Me.Controls.Add(Me.lblSelect)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximumSize = New System.Drawing.Size(420, 600)
        Me.MinimumSize = New System.Drawing.Size(340, 400)
        Me.Name = "frmSelectDivision"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents lblSelect As System.Windows.Forms.Label
    Friend WithEvents tvPlayers As System.Windows.Forms.TreeView
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents lvPlayers As System.Windows.Forms.ListView
#End Region

End Class
