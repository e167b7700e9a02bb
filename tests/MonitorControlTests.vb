''' <summary>
''' Drives the monitor-control page of one running program, which the fixture shares across these
''' tests. Each test sets controls and raises their events on the window's thread through OnWindow
''' and Raise. It then reads the result from text boxes, from Monitors.xml, or from the bytes a
''' PtyPair receives. Because the window is shared, a test must not rely on state that another test
''' leaves behind. For that reason the command string is cleared first, and Monitors.xml is put back
''' in Finally.
''' </summary>
Public Class MonitorControlTests
    Implements IClassFixture(Of RunningProgram)

    Private ReadOnly program As RunningProgram

    Public Sub New(ByVal program As RunningProgram)
        Me.program = program
    End Sub

    <Fact>
    Public Sub ButtonsComposeTheCommandThatTheTestPageSends()
        Dim form As MainForm = program.Form
        ' Earlier tests on the same window may have left text in the command string, so it is
        ' cleared before building.
        program.Raise(form.cmdClear, "OnClick")
        program.OnWindow(Sub()
                             form.txtCommand.Text = "VOL"
                             form.txtHexValue.Text = "1B"
                             form.updnDelay.Value = 250
                         End Sub)
        ' Each click appends its own token, so the expected string is these five tokens joined in
        ' this order: the hex box's 1B becomes {0x1B}, and a delay of 250 becomes {DELAY 250}.
        For Each button As Button In {form.cmdCommand, form.cmdHexValue, form.cmdDelay, form.cmdCarriageReturn, form.cmdLineFeed}
            program.Raise(button, "OnClick")
        Next
        Assert.Equal("VOL{0x1B}{DELAY 250}{CR}{LF}", form.txtCommandString.Text)
        Assert.Equal(form.txtCommandString.Text, form.txtTestCommandString.Text)
        program.Raise(form.cmdClear, "OnClick")
        Assert.Equal("", form.txtCommandString.Text)
    End Sub

    <Fact>
    Public Sub ChoosingAMonitorAndAFunctionShowsItsCommand()
        Dim form As MainForm = program.Form
        ' The page is taken off the window at start, so the list has no handle of its own yet.
        program.OnWindow(Sub()
                             Assert.NotEqual(IntPtr.Zero, form.lvDefineMonitors.Handle)
                             form.cmbDefineFunction.SelectedItem = "PowerOff"
                             form.lvDefineMonitors.Items(0).Selected = True
                         End Sub)
        ' Selecting the item here does not run the list's handler, so that event is raised
        ' directly. The later function change needs no raise, because setting the combo's item
        ' updates the string by itself.
        program.Raise(form.lvDefineMonitors, "OnSelectedIndexChanged")
        Assert.Equal("POWER OFF{CR}", form.txtCommandString.Text)
        program.OnWindow(Sub() form.cmbDefineFunction.SelectedItem = "PowerOn")
        Assert.Equal("POWER ON{CR}", form.txtCommandString.Text)
    End Sub

    <Fact>
    Public Sub EditedLibraryIsSavedToMonitorsXml()
        Dim file As String = Path.Combine(RunningProgram.StartupFolder, "Application", "Settings", "Monitors.xml")
        Dim original As String = IO.File.ReadAllText(file)
        Try
            ' The edit goes into the grid's bound DataTable, which is what the save writes out.
            program.OnWindow(Sub() DirectCast(program.Form.DataGridView1.DataSource, DataTable).Rows(0)("PowerOn") = "ON{0x0D}")
            program.Raise(program.Form.cmdSaveData, "OnClick")
            Dim saved As New DataSet
            saved.ReadXml(file)
            Assert.Equal("ON{0x0D}", saved.Tables(0).Rows(0)("PowerOn"))
            Assert.Equal("Generic", saved.Tables(0).Rows(0)("Name"))
        Finally
            IO.File.WriteAllText(file, original)
        End Try
    End Sub

    <Fact>
    Public Sub TestCommandReachesTheSerialPort()
        Using pair As New PtyPair(), farEnd As New FileStream(pair.Far, FileMode.Open, FileAccess.Read)
            program.OnWindow(Sub()
                                 program.Form.cmbCommPort.Text = pair.Near
                                 program.Form.txtTestCommandString.Text = "PWR{0x31}{CR}"
                             End Sub)
            program.Raise(program.Form.cmdTestMonitor, "OnClick")
            Dim received As New List(Of Byte)
            Dim buffer(15) As Byte
            ' A read can return fewer bytes than were sent, so reading goes on until all five
            ' arrive: {0x31} is sent as one byte and {CR} as carriage return.
            While received.Count < 5
                Dim read As Integer = farEnd.Read(buffer, 0, buffer.Length)
                received.AddRange(buffer.Take(read))
            End While
            Assert.Equal(System.Text.Encoding.ASCII.GetBytes("PWR1" & vbCr), received.ToArray())
        End Using
    End Sub
End Class
