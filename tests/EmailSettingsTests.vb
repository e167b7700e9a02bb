Imports System.Xml

Public Class EmailSettingsTests

    <Fact>
    Public Sub SavedEmailSettingsAreLoadedAtTheNextStart()
        ' The first run is disposed before the second one starts, so whatever the second run shows
        ' can only have come back from what btnSave wrote to disk, not from the live form.
        Using first As New RunningProgram()
            Dim form As MainForm = first.Form
            first.OnWindow(Sub()
                               form.txtFrom.Text = "server@example.com"
                               form.txtTo.Text = "ann@example.com;bob@example.com"
                               form.txtServer.Text = "mail.example.com"
                               form.txtSubject.Text = "Network notice"
                               form.txtBody.Text = "A player needs attention."
                               ' The password has no text box in this flow; it goes through the
                               ' shared strPassword variable, which is what gets saved and later
                               ' reloaded.
                               strPassword = "Mail7"
                           End Sub)
            first.Raise(form.btnSave, "OnClick")
            Dim saved As New XmlDocument()
            saved.Load(Path.Combine(RunningProgram.StartupFolder, "Application", "Settings", "Settings.xml"))
            Assert.Equal("mail.example.com", saved.SelectSingleNode("/Settings/Email/SMTP").InnerText)
            ' The mail server's password is not kept as it is typed.
            Dim kept As String = saved.SelectSingleNode("/Settings/Email/SMTPAuthentication/Password").InnerText
            ' The stored value must be present yet must not contain the typed text, so both an
            ' empty entry and a plain copy would fail here.
            Assert.NotEmpty(kept)
            Assert.DoesNotContain("Mail7", kept)
        End Using
        ' Clearing strPassword between the runs means the last assertion passes only if the second
        ' start reads the password back from Settings.xml.
        strPassword = ""

        Using second As New RunningProgram()
            Dim form As MainForm = second.Form
            Assert.Equal({"server@example.com", "ann@example.com;bob@example.com", "mail.example.com", "Network notice", "A player needs attention."},
                         {form.txtFrom.Text, form.txtTo.Text, form.txtServer.Text, form.txtSubject.Text, form.txtBody.Text})
            Assert.Equal("Mail7", strPassword)
        End Using
    End Sub
End Class
