' Declares the main window's fields: each control, timer, background worker and serial port is a
' Friend WithEvents field, so methods of the class can attach to their events with Handles
' clauses. Importing StreamReader, Thread, SoundPlayer and DateAndTime as types lets their shared
' members be called without qualification, alongside the socket, threading and cryptography
' namespaces. The three private fields at the end carry state between event handlers: two Boolean
' flags that stop work from re-entering, and the NetworkSubdivision for the current selection.
' Every field starts as Nothing or False until something assigns it.
Imports System.Net.Sockets
Imports System.Threading
Imports System.Threading.Thread
Imports Microsoft.VisualBasic.DateAndTime
Imports System.IO.StreamReader
Imports System.Security.Cryptography
Imports System.Media.SoundPlayer

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Container for non-visual components such as timers and tooltips, so that disposing it
    ''' releases them together; it is Nothing until assigned, and disposing a Nothing container
    ''' would throw.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' BackgroundWorker raises DoWork on a thread-pool thread, so a DoWork handler must not touch
    ''' any control field here directly; ProgressChanged and RunWorkerCompleted come back on the
    ''' thread that called RunWorkerAsync, which is the UI thread when started from a form event.
    ''' Calling RunWorkerAsync while it is still busy throws InvalidOperationException.
    ''' </summary>
    Friend WithEvents serverBGWorker As System.ComponentModel.BackgroundWorker
    Friend WithEvents splitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    ''' <summary>
    ''' Top-level tab strip; a TabPage field declared here shows only after it is added to some
    ''' TabControl's TabPages collection, so declaration order says nothing about tab order.
    ''' </summary>
    Friend WithEvents TabMainForm As System.Windows.Forms.TabControl
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents ButtonUpdateList As System.Windows.Forms.Button
    Friend WithEvents TabPage6 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage7 As System.Windows.Forms.TabPage
    ''' <summary>
    ''' ListViewTmpl, ListViewSetting, ListViewMedia, ListViewSet and ListViewSche each keep their
    ''' own Items collection; an item object can belong to only one ListView at a time, and adding
    ''' one that is already owned elsewhere throws ArgumentException.
    ''' </summary>
    Friend WithEvents ListViewTmpl As System.Windows.Forms.ListView
    Friend WithEvents TabPage8 As System.Windows.Forms.TabPage
    Friend WithEvents ListViewSetting As System.Windows.Forms.ListView
    Friend WithEvents ListViewMedia As System.Windows.Forms.ListView
    Friend WithEvents ListViewSet As System.Windows.Forms.ListView
    ''' <summary>
    ''' WithEvents binding follows the field, not the control: assigning a new Button here detaches
    ''' Handles methods from the old instance and attaches them to the new one.
    ''' </summary>
    Friend WithEvents ButtonConnectServer As System.Windows.Forms.Button
    Friend WithEvents ListTasks As System.Windows.Forms.ListBox
    Friend WithEvents txtServerIP As System.Windows.Forms.TextBox
    Friend WithEvents ListViewLog As System.Windows.Forms.ListView
    Friend WithEvents ListViewProcess As System.Windows.Forms.ListView
    Friend WithEvents fraMachine As System.Windows.Forms.GroupBox
    Friend WithEvents tabMisc As System.Windows.Forms.TabPage
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents ButtonWriteXML As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents ButtonPushFiles As System.Windows.Forms.Button
    Friend WithEvents ButtonDownloadFiles As System.Windows.Forms.Button
    Friend WithEvents TabPage10 As System.Windows.Forms.TabPage
    ''' <summary>
    ''' SerialPort raises DataReceived on a secondary thread, so any handler that writes into
    ''' txtDataRecieved or another control must marshal through Invoke or BeginInvoke. Open throws
    ''' UnauthorizedAccessException when the port is already in use and IOException when the named
    ''' port does not exist.
    ''' </summary>
    Friend WithEvents SerialPort1 As System.IO.Ports.SerialPort
    Friend WithEvents fraSerial As System.Windows.Forms.GroupBox
    Friend WithEvents lblCommPort As System.Windows.Forms.Label
    ''' <summary>
    ''' Port picker for SerialPort1; the parity, baud, stop-bit and data-bit combos below supply the
    ''' other settings. SerialPort rejects StopBits.None and DataBits outside 5 to 8 with
    ''' ArgumentOutOfRangeException, so values from these combos must map onto those ranges before
    ''' they are assigned.
    ''' </summary>
    Friend WithEvents cboCommPorts As System.Windows.Forms.ComboBox
    Friend WithEvents lblStopBits As System.Windows.Forms.Label
    Friend WithEvents lblDataBits As System.Windows.Forms.Label
    Friend WithEvents lblParity As System.Windows.Forms.Label
    Friend WithEvents lblBaud As System.Windows.Forms.Label
    Friend WithEvents cmdDisconnect As System.Windows.Forms.Button
    Friend WithEvents cmdConnect As System.Windows.Forms.Button
    ''' <summary>
    ''' RichTextBox that shows received serial text; appending to it from the DataReceived thread
    ''' without marshalling raises a cross-thread exception when debugging.
    ''' </summary>
    Friend WithEvents txtDataRecieved As System.Windows.Forms.RichTextBox
    Friend WithEvents lblRxData As System.Windows.Forms.Label
    Friend WithEvents cboParity As System.Windows.Forms.ComboBox
    Friend WithEvents cboBaudRate As System.Windows.Forms.ComboBox
    Friend WithEvents cboStopBits As System.Windows.Forms.ComboBox
    Friend WithEvents cboDataBits As System.Windows.Forms.ComboBox
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents btnEASSend As System.Windows.Forms.Button
    Friend WithEvents lblSeconds As System.Windows.Forms.Label
    Friend WithEvents txtDwell As System.Windows.Forms.TextBox
    Friend WithEvents chkInfinite As System.Windows.Forms.CheckBox
    Friend WithEvents lblDwellTime As System.Windows.Forms.Label
    Friend WithEvents txtUDTM As System.Windows.Forms.TextBox
    Friend WithEvents lblUDTM As System.Windows.Forms.Label
    Friend WithEvents lstEASEvents As System.Windows.Forms.ListBox
    Friend WithEvents lblMXEASEvent As System.Windows.Forms.Label
    ''' <summary>
    ''' Windows Forms Timer raises Tick on the UI thread, so a long Tick handler freezes the form;
    ''' setting Interval below 1 throws ArgumentOutOfRangeException, and Tick fires only while
    ''' Enabled is True.
    ''' </summary>
    Friend WithEvents SerialTimer As System.Windows.Forms.Timer
    Friend WithEvents btnEASStop As System.Windows.Forms.Button
    Friend WithEvents txtMessage As System.Windows.Forms.TextBox
    Friend WithEvents btnTextSend As System.Windows.Forms.Button
    Friend WithEvents btnStop As System.Windows.Forms.Button
    Friend WithEvents TabEAS As System.Windows.Forms.TabControl
    Friend WithEvents TabPage13 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage14 As System.Windows.Forms.TabPage
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    ''' <summary>
    ''' PropertyGrid writes each edited value straight into its SelectedObject as soon as the cell
    ''' is committed, independently of whatever cmdApply or cmdOK do afterwards.
    ''' </summary>
    Friend WithEvents propPlayer As System.Windows.Forms.PropertyGrid
    Friend WithEvents lblMinutes As System.Windows.Forms.Label
    ''' <summary>
    ''' NumericUpDown.Value is a Decimal that must lie between Minimum and Maximum; assigning a
    ''' value outside that range throws ArgumentOutOfRangeException rather than clamping, so code
    ''' that restores a saved number must clamp it first.
    ''' </summary>
    Friend WithEvents NumericUpDown1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblResponseOverdue As System.Windows.Forms.Label
    Friend WithEvents cmdMinimize As System.Windows.Forms.Button
    Friend WithEvents picPreview As System.Windows.Forms.PictureBox
    Friend WithEvents picBorder As System.Windows.Forms.PictureBox
    ''' <summary>
    ''' Context menu whose items, from AddToolStripMenuItem to DisableToolStripMenuItem and the
    ''' division and move items further down, each raise their own Click event through their
    ''' WithEvents field.
    ''' </summary>
    Friend WithEvents ctxNetwork As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents AddToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents EnableToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DisableToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tabEmail As System.Windows.Forms.TabPage
    Friend WithEvents lblMessageText As System.Windows.Forms.Label
    Friend WithEvents txtBody As System.Windows.Forms.TextBox
    Friend WithEvents lblSubject As System.Windows.Forms.Label
    Friend WithEvents txtSubject As System.Windows.Forms.TextBox
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents txtTo As System.Windows.Forms.TextBox
    Friend WithEvents lblToEmail As System.Windows.Forms.Label
    Friend WithEvents txtFrom As System.Windows.Forms.TextBox
    Friend WithEvents lblFrom As System.Windows.Forms.Label
    Friend WithEvents txtServer As System.Windows.Forms.TextBox
    Friend WithEvents lblSMTPServer As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents TextBox5 As System.Windows.Forms.TextBox
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents TextBox6 As System.Windows.Forms.TextBox
    Friend WithEvents Label30 As System.Windows.Forms.Label
    ''' <summary>
    ''' One ToolTip component serves every control; text is attached per control with SetToolTip
    ''' rather than through a property on the control itself.
    ''' </summary>
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ListViewPlayer As System.Windows.Forms.ListView
    Friend WithEvents tabstripActivityLogs As System.Windows.Forms.TabControl
    Friend WithEvents tabpageEditor As System.Windows.Forms.TabPage
    Friend WithEvents tabpagePlayer As System.Windows.Forms.TabPage
    Friend WithEvents tabpageDailyUpdate As System.Windows.Forms.TabPage
    Friend WithEvents chkAutoSense As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Second UI-thread timer, separate from SerialTimer; the two have independent intervals and
    ''' Enabled states, so stopping one leaves the other running.
    ''' </summary>
    Friend WithEvents RunClock As System.Windows.Forms.Timer
    Friend WithEvents tabAdmin As System.Windows.Forms.TabPage
    Friend WithEvents picUsers As System.Windows.Forms.PictureBox
    Friend WithEvents lblUsers As System.Windows.Forms.Label
    Friend WithEvents fraUsers As System.Windows.Forms.GroupBox
    Friend WithEvents cmdDeleteUsers As System.Windows.Forms.Button
    Friend WithEvents cmdDeleteUser As System.Windows.Forms.Button
    Friend WithEvents cmdAddUser As System.Windows.Forms.Button
    Friend WithEvents cmdUserProperties As System.Windows.Forms.Button
    Friend WithEvents lblEmailMinutes As System.Windows.Forms.Label
    Friend WithEvents lblUnresponsive As System.Windows.Forms.Label
    ''' <summary>
    ''' Minutes value for the email setting; like NumericUpDown1 it rejects assignments outside its
    ''' Minimum and Maximum, and the Decimal needs an explicit conversion before it is used as an
    ''' Integer.
    ''' </summary>
    Friend WithEvents updnEmail As System.Windows.Forms.NumericUpDown
    Friend WithEvents picEmail As System.Windows.Forms.PictureBox
    Friend WithEvents fraEmail As System.Windows.Forms.GroupBox
    Friend WithEvents lblEmail As System.Windows.Forms.Label
    Friend WithEvents fraPlayerOptions As System.Windows.Forms.GroupBox
    Friend WithEvents chkReenable As System.Windows.Forms.CheckBox
    Friend WithEvents lblPlayerOptions As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents chkAuthentication As System.Windows.Forms.CheckBox
    Friend WithEvents cmdAuthentication As System.Windows.Forms.Button
    Friend WithEvents picActivityLogs As System.Windows.Forms.PictureBox
    Friend WithEvents lblActivityLogs As System.Windows.Forms.Label
    Friend WithEvents ListViewSche As System.Windows.Forms.ListView
    Friend WithEvents lblFileManager As System.Windows.Forms.Label
    Friend WithEvents picFileManager As System.Windows.Forms.PictureBox
    Friend WithEvents LblMedia As System.Windows.Forms.Label
    Friend WithEvents LblSet As System.Windows.Forms.Label
    Friend WithEvents LblSche As System.Windows.Forms.Label
    Friend WithEvents LblTmpl As System.Windows.Forms.Label
    Friend WithEvents LblSetting As System.Windows.Forms.Label
    Friend WithEvents lblEAS As System.Windows.Forms.Label
    Friend WithEvents picEAS As System.Windows.Forms.PictureBox
    Friend WithEvents AddDivisionToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MoveUpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MoveDownToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MoveToAnotherDivisionToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents txtEASDwell As System.Windows.Forms.TextBox
    Friend WithEvents tabpageInstantCrawl As System.Windows.Forms.TabPage
    ''' <summary>
    ''' Rich text for the instant crawl, formatted by cmbFontName, cmbFontSize and the bold, italic
    ''' and underline buttons. SelectionFont returns Nothing when the selection spans more than one
    ''' font, so style toggles must check for Nothing before reading its Style or Size.
    ''' </summary>
    Friend WithEvents rtbInstantCrawl As System.Windows.Forms.RichTextBox
    Friend WithEvents ToolStripInstantCrawl As System.Windows.Forms.ToolStrip
    Friend WithEvents cmbFontName As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents cmbFontSize As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents btnBold As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnItalic As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnUnderline As System.Windows.Forms.ToolStripButton
    Friend WithEvents cmdStopInstantCrawl As System.Windows.Forms.Button
    Friend WithEvents lblInstantCrawlSeconds As System.Windows.Forms.Label
    Friend WithEvents txtInstantCrawlDwell As System.Windows.Forms.TextBox
    Friend WithEvents cmdSendInstantCrawl As System.Windows.Forms.Button
    Friend WithEvents lblInstantCrawlDwell As System.Windows.Forms.Label
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents chkInvert As System.Windows.Forms.CheckBox
    Friend WithEvents lblInstantCrawlResponse As System.Windows.Forms.Label
    Friend WithEvents tabMonitorControl As System.Windows.Forms.TabPage
    Friend WithEvents lblMonitorControl As System.Windows.Forms.Label
    Friend WithEvents picMonitorControl As System.Windows.Forms.PictureBox
    Friend WithEvents TabControl2 As System.Windows.Forms.TabControl
    Friend WithEvents tabDefine As System.Windows.Forms.TabPage
    Friend WithEvents tabAdvanced As System.Windows.Forms.TabPage
    Friend WithEvents tabPublish As System.Windows.Forms.TabPage
    Friend WithEvents lblDefineFunction As System.Windows.Forms.Label
    Friend WithEvents cmbDefineFunction As System.Windows.Forms.ComboBox
    ''' <summary>
    ''' Monitor list for the define tab; selection events can fire with an empty SelectedItems
    ''' collection while the selection changes, so handlers must check Count before indexing item 0.
    ''' </summary>
    Friend WithEvents lvDefineMonitors As System.Windows.Forms.ListView
    Friend WithEvents SplitContainer2 As System.Windows.Forms.SplitContainer
    Friend WithEvents cmdSaveMonitor As System.Windows.Forms.Button
    Friend WithEvents fraCommands As System.Windows.Forms.GroupBox
    Friend WithEvents fraCommandString As System.Windows.Forms.GroupBox
    Friend WithEvents lblCommand As System.Windows.Forms.Label
    Friend WithEvents txtCommandString As System.Windows.Forms.TextBox
    Friend WithEvents cmdCommand As System.Windows.Forms.Button
    Friend WithEvents txtCommand As System.Windows.Forms.TextBox
    Friend WithEvents cmdLineFeed As System.Windows.Forms.Button
    Friend WithEvents lblLineFeed As System.Windows.Forms.Label
    Friend WithEvents cmdCarriageReturn As System.Windows.Forms.Button
    Friend WithEvents lblCarriage As System.Windows.Forms.Label
    Friend WithEvents cmdDelay As System.Windows.Forms.Button
    Friend WithEvents lblDelay As System.Windows.Forms.Label
    Friend WithEvents cmdHexValue As System.Windows.Forms.Button
    Friend WithEvents txtHexValue As System.Windows.Forms.TextBox
    Friend WithEvents lblHex As System.Windows.Forms.Label
    Friend WithEvents cmdDeleteMonitor As System.Windows.Forms.Button
    ''' <summary>
    ''' Delay amount for the command string; its Decimal Value is bounded by Minimum and Maximum in
    ''' the same way as the other NumericUpDown fields.
    ''' </summary>
    Friend WithEvents updnDelay As System.Windows.Forms.NumericUpDown
    Friend WithEvents cmdClear As System.Windows.Forms.Button
    Friend WithEvents cmbValueType As System.Windows.Forms.ComboBox
    Friend WithEvents lblValueType As System.Windows.Forms.Label
    Friend WithEvents cmdNewMonitor As System.Windows.Forms.Button
    ''' <summary>
    ''' DataGridView raises DataError when a cell value cannot be converted to its column type; if
    ''' that event has no handler, the grid shows a default error dialog.
    ''' </summary>
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents cmdSaveData As System.Windows.Forms.Button
    Friend WithEvents lblAdvanced As System.Windows.Forms.Label
    Friend WithEvents tabTest As System.Windows.Forms.TabPage
    Friend WithEvents lblTestCommandString As System.Windows.Forms.Label
    Friend WithEvents txtTestCommandString As System.Windows.Forms.TextBox
    Friend WithEvents fraSerialPortMonitor As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' Second set of serial setting combos for the monitor tab, prefixed cmb, distinct from the cbo
    ''' set used with fraSerial; the two sets hold independent selections, so code reading port
    ''' settings must pick the set that matches its tab.
    ''' </summary>
    Friend WithEvents cmbStopBits As System.Windows.Forms.ComboBox
    Friend WithEvents cmbDataBits As System.Windows.Forms.ComboBox
    Friend WithEvents cmbParity As System.Windows.Forms.ComboBox
    Friend WithEvents cmbBaudRate As System.Windows.Forms.ComboBox
    Friend WithEvents cmdMonitorDisconnect As System.Windows.Forms.Button
    Friend WithEvents cmdMonitorConnect As System.Windows.Forms.Button
    ''' <summary>
    ''' Port picker for the monitor connection; the same SerialPort rules apply here, with
    ''' StopBits.None rejected and DataBits limited to 5 through 8.
    ''' </summary>
    Friend WithEvents cmbCommPort As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents cmdTestMonitor As System.Windows.Forms.Button
    Friend WithEvents cmdImportMonitor As System.Windows.Forms.Button

    ''' <summary>
    ''' Whether or not the selected node is being refreshed.
    ''' No more selected node changed events are fired while this is true.
    ''' </summary>
    Dim blnUpdating As Boolean

    ''' <summary>
    ''' Whether or not the media library is being checked for new days.
    ''' No action is taken while this is true.
    ''' </summary>
    Dim blnNewDay As Boolean

    ''' <summary>
    ''' The NetworkSubdivision object for the selected node.
    ''' </summary>
    Dim selectedNodeInfo As NetworkSubdivision

End Class
