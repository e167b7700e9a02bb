Public Class frmMailServer

    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        txtUsername.Text = strUsername
        txtPassword.Text = strPassword
        txtPort.Text = intPort.ToString
        chkSSL.Checked = blnSSL
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' IsNumeric also accepts decimals, so CInt below rounds "25.4" to 25; a number outside the
        ' Integer range is refused as well.
        If Not IsNumeric(txtPort.Text) OrElse Math.Abs(Val(txtPort.Text)) > Integer.MaxValue Then
            MessageBox.Show("Please enter a number", "Invalid Input", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        Me.DialogResult = Windows.Forms.DialogResult.OK
        intPort = CInt(txtPort.Text)
        strUsername = txtUsername.Text
        strPassword = txtPassword.Text
        blnSSL = chkSSL.Checked
        Me.Close()
    End Sub

    ''' <summary>
    ''' Closing without saving leaves the shared settings unchanged.
    ''' </summary>
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub txtPort_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPort.Leave
        ' This only warns and lets focus move on; OK repeats the check before anything is saved.
        If Not IsNumeric(txtPort.Text) Then
            MessageBox.Show("Please enter a number", "Invalid Input", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub
End Class
