Imports System.Xml

Public Class EmailSettingsTests

    <Fact>
    Public Sub SavedEmailSettingsAreLoadedAtTheNextStart()
        Using first As New RunningProgram()
            Dim form As MainForm = first.Form
            first.OnWindow(Sub()
                               form.txtFrom.Text = "server@example.com"
                               form.txtTo.Text = "ann@example.com;bob@example.com"
                               form.txtServer.Text = "mail.example.com"
                               form.txtSubject.Text = "Network notice"
                               form.txtBody.Text = "A player needs attention."
                           End Sub)
            first.Raise(form.btnSave, "OnClick")
            Dim saved As New XmlDocument()
            saved.Load(Path.Combine(RunningProgram.StartupFolder, "Application", "Settings", "Settings.xml"))
            Assert.Equal("mail.example.com", saved.SelectSingleNode("/Settings/Email/SMTP").InnerText)
        End Using

        Using second As New RunningProgram()
            Dim form As MainForm = second.Form
            Assert.Equal({"server@example.com", "ann@example.com;bob@example.com", "mail.example.com", "Network notice", "A player needs attention."},
                         {form.txtFrom.Text, form.txtTo.Text, form.txtServer.Text, form.txtSubject.Text, form.txtBody.Text})
        End Using
    End Sub
End Class
