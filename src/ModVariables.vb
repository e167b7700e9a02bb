' Holds the program's global folder and file paths, FTP credentials, and further settings that
' InitializeFoldersAndPaths does not assign. That routine reads the system name from System.xml
' beside the executable and picks one of two folder layouts and credential sets from it. It then
' creates the application folders, derives the file paths and writes them to the log. Other
' modules read these fields, so the routine must run before the paths are used; SaveLog in
' particular builds its file name from FolderLogs.
Imports Microsoft.Win32

Module ModVariables
    Public SystemName As String
    Public FilePathSystemInfo As String
    Public FTPUserID As String
    Public FTPPassword As String

    Public FolderApplication As String
    Public FolderMedia As String
    Public FolderSets As String
    Public FolderSchedules As String
    Public FolderTemplates As String
    Public FolderSettings As String
    Public FolderEvents As String
    Public FolderLists As String
    Public FolderPlaylists As String
    Public FolderLogs As String
    Public FolderEIZPlayer As String
    Public FolderInstantCrawl As String

    Public FilePathNetworkStructure As String
    Public FilePathMachineInfo As String
    Public FilePathLog As String
    Public FilePathConfirm As String
    Public strDailyUpdateLog As String
    Public strEditorLog As String
    Public strPlayerLog As String
    Public FolderPlayerRoot As String
    Public FolderPlayerMedia As String
    Public FolderPlayerSets As String
    Public FolderPlayerSchedules As String
    Public FolderPlayerTemplates As String
    Public FolderPlayerHoldConfirm As String
    Public FilePathPlayerConfirm As String
    Public FilePathMasterSche As String
    Public FolderWebData As String
    Public FolderWebImages As String
    Public FilePathPlayerStatus As String
    Public FilePathPlaylists As String

    Public LocalID As String
    Public MXInstantCrawlTxt As String
    Public MXInstantCrawlRTF As String
    Public MXInstantCrawlInst As String
    Public MXEASDataFile As String
    Public MXEASStopFile As String

    Public DataFile As String
    Public blnAuthentication As Boolean
    Public intPort As Integer
    Public strUsername As String
    Public strPassword As String
    Public strSMTP As String
    Public blnSSL As Boolean
    Public intIndex As Integer
    Public strRandom As String


    Public Sub InitializeFoldersAndPaths()
        ' On Error Resume Next lets a failing step move on to the next one, so the remaining paths
        ' are still assigned.
        On Error Resume Next
        FilePathSystemInfo = Application.StartupPath & "\System.xml"

        ' Upper-casing makes the comparison below ignore case; a missing file or value yields an
        ' empty string and selects the second layout.
        SystemName = UCase(ModFunctions.GetValueFromSettingFile(FilePathSystemInfo, "System", "Name"))

        Dim rootDrive As String
        ' GetPathRoot returns the drive with its trailing backslash, such as C:\, which is why
        ' folder names are appended to rootDrive without a separator.
        rootDrive = System.IO.Path.GetPathRoot(Application.StartupPath)

        ' The branch sets the application folder, the FTP credentials used by the FTP helpers, and
        ' the player root.
        If (SystemName = "MEDIAXTREME") Then
            FolderApplication = Application.StartupPath & "\Application"
            FTPUserID = "EIZServer"
            FTPPassword = "FTP_PASSWORD"
            FolderPlayerRoot = ModFunctions.subGetRegValue(RegistryHive.LocalMachine, "Software\DalreNor\MediaXtreme", "Application Folder")
            ' An absent key or value returns Nothing, which equals an empty string here, so the
            ' player root falls back to a folder on the root drive, created if missing.
            If (FolderPlayerRoot = "") Then
                If Not System.IO.Directory.Exists(rootDrive & "MX5Player") Then
                    System.IO.Directory.CreateDirectory(rootDrive & "MX5Player")
                End If
                FolderPlayerRoot = rootDrive & "MX5Player"
            End If
            FolderPlayerHoldConfirm = FolderPlayerRoot & "\Settings"
        Else
            FolderApplication = Application.StartupPath & "\ApplicationMPod"
            FTPUserID = "MPodEIZ"
            FTPPassword = "MPOD_FTP_PASSWORD"
            FolderPlayerRoot = "C:\MediaPOD\Application"
            FolderPlayerHoldConfirm = FolderPlayerRoot & "\FTPRoot"
            ' FilePathMasterSche is assigned only in this branch; the other layout leaves it
            ' unset.
            FilePathMasterSche = FolderPlayerHoldConfirm & "\Master.sch"
        End If

        ' CreateFolder returns False both for an existing folder and for a failure, and the result
        ' is ignored.
        ModFunctions.CreateFolder(FolderApplication)
        ModFunctions.CreateFolder(FolderPlayerRoot)
        ModFunctions.CreateFolder(FolderPlayerHoldConfirm)


        FolderMedia = FolderApplication & "\Media"
        ModFunctions.CreateFolder(FolderMedia)

        FolderSets = FolderApplication & "\Sets"
        ModFunctions.CreateFolder(FolderSets)

        FolderSchedules = FolderApplication & "\Schedules"
        ModFunctions.CreateFolder(FolderSchedules)

        FolderTemplates = FolderApplication & "\Templates"
        ModFunctions.CreateFolder(FolderTemplates)

        FolderSettings = FolderApplication & "\Settings"
        ModFunctions.CreateFolder(FolderSettings)

        FolderLists = FolderApplication & "\Lists"
        ModFunctions.CreateFolder(FolderLists)

        FolderPlaylists = FolderApplication & "\Playlists"
        ModFunctions.CreateFolder(FolderPlaylists)

        ' FolderLogs is set before the first SaveLog call below, so those log lines go to the
        ' dated file in this folder.
        FolderLogs = FolderApplication & "\Logs"
        ModFunctions.CreateFolder(FolderLogs)

        FolderEIZPlayer = FolderApplication & "\EIZPlayer"
        ModFunctions.CreateFolder(FolderEIZPlayer)

        FolderEvents = FolderApplication & "\Events"
        ModFunctions.CreateFolder(FolderEvents)


        FolderInstantCrawl = FolderApplication & "\Instant Crawl"
        ModFunctions.CreateFolder(FolderInstantCrawl)
        MXInstantCrawlRTF = FolderInstantCrawl & "\MXInstantCrawl.rtf"
        MXInstantCrawlInst = FolderInstantCrawl & "\MXInstantCrawl.inst"
        MXInstantCrawlTxt = FolderInstantCrawl & "\Instant.txt"

        MXEASDataFile = FolderEvents & "\EASData.txt"
        MXEASStopFile = FolderEvents & "\EASStop.txt"

        FilePathNetworkStructure = FolderSettings & "\NetworkStructure.xml"
        FilePathMachineInfo = FolderSettings & "\Machine.xml"
        ' SaveLog replaces FilePathLog with a dated name on every call, so the log line that
        ' follows overwrites this value.
        FilePathLog = FolderLogs & "\EIZ_Log.txt"

        strDailyUpdateLog = FolderLogs & "\DailyUpdate_Log.txt"
        strEditorLog = FolderLogs & "\Editor_Log.txt"
        strPlayerLog = FolderLogs & "\Player_Log.txt"

        ModFunctions.SaveLog("==========================================")
        ModFunctions.SaveLog("InitializeFoldersAndPaths...")
        ModFunctions.SaveLog("SystemName-" & SystemName)
        ModFunctions.SaveLog("FolderApplication-" & FolderApplication)


        FilePathConfirm = FolderSettings & "\Confirm.txt"


        FilePathPlayerConfirm = FolderPlayerHoldConfirm & "\Confirm.txt"
        ModFunctions.SaveLog("FilePathPlayerConfirm-" & FilePathPlayerConfirm)

        ' Of the player subfolders, only Schedules is created here.
        FolderPlayerMedia = FolderPlayerRoot & "\Media"
        FolderPlayerSets = FolderPlayerRoot & "\Sets"

        FolderPlayerSchedules = FolderPlayerRoot & "\Schedules"
        ModFunctions.CreateFolder(FolderPlayerSchedules)

        FolderPlayerTemplates = FolderPlayerRoot & "\Templates"
        ' The web folders sit under the root drive and are neither created nor checked here.
        FolderWebData = rootDrive & "Inetpub\wwwroot\tmlive\Data\"
        FilePathPlaylists = FolderWebData & "\Playlists.ini"
        ' Unlike the web files, PlayerStatus.ini sits in the local Settings folder.
        FilePathPlayerStatus = FolderSettings & "\PlayerStatus.ini"
        FolderWebImages = rootDrive & "Inetpub\wwwroot\tmlive\TNImage\"

        ModFunctions.SaveLog("System Drive-" & rootDrive)
        ModFunctions.SaveLog("FolderWebData-" & FolderWebData)
        ModFunctions.SaveLog("FilePathPlayerStatus-" & FilePathPlayerStatus)
        ModFunctions.SaveLog("FolderWebImages-" & FolderWebImages)
        ModFunctions.SaveLog("===Finish InitializeFoldersAndPaths===")
    End Sub

End Module
