Imports System.Net.Sockets
Imports System.IO.Ports

Imports System.Data.SqlClient
Imports System.Runtime.Serialization.Formatters.Binary
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    Public Shared cllAlertPlayerStatus As New Dictionary(Of String, String)

    Private WithEvents mainServerProcess As ServerProcess = ServerProcess.GetServerProcess 'This var is used to share/access server settings, variables, network structure.

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        mainServerProcess.LoadNetworkStructureInfo(treeViewNetworkStructure, ListViewGroups)
        ' Add any initialization after the InitializeComponent() call.
    End Sub


    'Boolean variable to whether the program is in the loading or resizing state.
    'If the program is in the loading state, the subroutines caused by changes of
    'positions and size are not executed.
    Dim blnFormLoading = True


    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Any statement that throws is skipped and loading continues with the next one, so later
        ' steps can run with earlier ones left undone.
        On Error Resume Next

        ' The tab at index 5 is removed before the lookup by name. After that removal every later
        ' tab's index drops by one.
        TabMainForm.TabPages(5).Hide()
        TabMainForm.Controls.Remove(TabMainForm.TabPages(5))
        TabMainForm.Controls.Remove(TabMainForm.TabPages("tabMonitorControl"))

        InitializeFormControls()
        LoadSettingsXMLFile()
        Call subLoadMonitorXMLFile()

        ' The connect handler is called with Nothing for sender and event args, so it must not use
        ' either.
        cmdConnect_Click(Nothing, Nothing)


        ' The background worker gets this form as its argument.
        serverBGWorker.RunWorkerAsync(Me)

        Dim mnodeCurrentNode As TreeNode
        ' This uses the node selected when the constructor loaded the network structure, before
        ' FillTreeView runs below.
        mnodeCurrentNode = treeViewNetworkStructure.SelectedNode
        Dim nsCurrent As NetworkSubdivision = mnodeCurrentNode.Tag()
        ' For a subdivision named Lobby this gives FolderEIZPlayer & "\Lobby.INI".
        Dim INIPath As String = ModVariables.FolderEIZPlayer & "\" & nsCurrent.Name & ".INI"

        Dim iniSetting As New IniFile(INIPath)
        ' A non-numeric setting, or a number outside the control's Minimum to Maximum range,
        ' throws here, and updnEmail keeps its designer value.
        updnEmail.Value = System.Convert.ToInt32(iniSetting.IniReadValue("Setting", "ResponseOverdueTime"))

        'Fill up the tree view by populating it with all the network divisions.
        mainServerProcess.FillTreeView(mainServerProcess.mNetworkStructure.RootDivision, treeViewNetworkStructure)

        Me.blnResizeDescriptionPane(Me.propPlayer, 8)

        Dim oFonts As New System.Drawing.Text.InstalledFontCollection
        Dim oFontFamilies() As FontFamily = oFonts.Families
        For Each oFontFamily As FontFamily In oFontFamilies
            cmbFontName.Items.Add(oFontFamily.Name)
        Next
        ' If the text box font is not among the installed families, nothing gets selected.
        cmbFontName.SelectedItem = rtbInstantCrawl.Font.Name

        ' This fills the sizes 8, 10, ... 72, which is 33 entries.
        For i = 8 To 72 Step 2
            cmbFontSize.Items.Add(i)
        Next
        ' Index 5 is 8 + 2 * 5 = 18.
        cmbFontSize.SelectedIndex = 5 'point size 18

        ' From here on, code that checks blnFormLoading sees loading as finished.
        Me.blnFormLoading = False
        ' If no font name was selected, this throws and the text box keeps its font.
        rtbInstantCrawl.Font = New System.Drawing.Font(cmbFontName.SelectedItem.ToString(), CInt(cmbFontSize.SelectedItem))
        rtbInstantCrawl.Text = My.Settings.InstantCrawlText
        TabEAS.Controls.Remove(TabEAS.TabPages("TabPage13"))

        Me.cmdApply.Enabled = False
    End Sub
End Class
