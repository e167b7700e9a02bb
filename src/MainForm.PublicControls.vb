' Adds a check box and list box to MainForm as public fields whose events can be handled with
' Handles clauses.
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region "Public controls"
    Public WithEvents chkPlayerFolders As System.Windows.Forms.CheckBox
    Public WithEvents lstUsers As System.Windows.Forms.ListBox
#End Region

End Class
