''' <summary>
''' One machine's settings as the property grid shows them. Each property reads and writes the
''' unit field of the same meaning, so code may use either name.
''' </summary>
Public Class MachineInformation
    ''' <summary>
    ''' Values are explicit, so the numbers stay fixed if members are reordered.
    ''' </summary>
    Public Enum MachineType
        Player = 0
        Server = 1
        Division = 2
    End Enum

    ''' <summary>
    ''' String fields start as "", so the matching properties return "" rather than Nothing until
    ''' something else is assigned.
    ''' </summary>
    Public unitName As String = ""
    Public unitID As String = ""
    ''' <summary>
    ''' Defaults to Player, the zero value, until set.
    ''' </summary>
    Public unitType As MachineType
    Public unitAddress As String = ""
    Public unitSchedule As String = ""
    Public unitUpdateTime As String = ""
    ''' <summary>
    ''' RunClock_Tick sets this to 1 before calling subChangePlayerINI for a player with a Schedule.
    ''' </summary>
    Public unitUpdateReady As Integer
    Public unitLastCheckInTime As String = ""
    Public unitUploadFrequency As String = ""
    Public unitEnabled As Boolean
    ''' <summary>
    ''' GetNodeIPAndSend sends EAS data only to units whose field is True, turning it into "1"
    ''' through CInt and Abs.
    ''' </summary>
    Public unitEAS As Boolean
    Public unitResponseOverdueTime As String = ""
    Public unitMonitor As String = ""
    ''' <summary>
    ''' Starts at the zero value of NetworkSubdivision.COMPortType.
    ''' </summary>
    Public unitCOMPort As NetworkSubdivision.COMPortType

    Public Property Name() As String
        Get
            Return unitName
        End Get
        Set(ByVal value As String)
            unitName = value
        End Set
    End Property

    Public Property ID() As String
        Get
            Return unitID
        End Get
        Set(ByVal value As String)
            unitID = value
        End Set
    End Property

    Public Property Type() As MachineType
        Get
            Return unitType
        End Get
        Set(ByVal value As MachineType)
            unitType = value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes unitAddress. GetNodeIPAndSend and GetNodeIPInfo use this value as the FTP
    ''' host.
    ''' </summary>
    Public Property IPAddress() As String
        Get
            Return unitAddress
        End Get
        Set(ByVal value As String)
            unitAddress = value
        End Set
    End Property

    ''' <summary>
    ''' RunClock_Tick skips players whose Schedule is "" when marking updates.
    ''' </summary>
    Public Property Schedule() As String
        Get
            Return unitSchedule
        End Get
        Set(ByVal value As String)
            unitSchedule = value
        End Set
    End Property

    Public Property UpdateTime() As String
        Get
            Return unitUpdateTime
        End Get
        Set(ByVal value As String)
            unitUpdateTime = value
        End Set
    End Property

    Public Property UpdateReady() As Integer
        Get
            Return unitUpdateReady
        End Get
        Set(ByVal value As Integer)
            unitUpdateReady = value
        End Set
    End Property

    Public Property LastCheckInTime() As String
        Get
            Return unitLastCheckInTime
        End Get
        Set(ByVal value As String)
            unitLastCheckInTime = value
        End Set
    End Property

    Public Property UploadFrequency() As String
        Get
            Return unitUploadFrequency
        End Get
        Set(ByVal value As String)
            unitUploadFrequency = value
        End Set
    End Property

    Public Property Enabled() As Boolean
        Get
            Return unitEnabled
        End Get
        Set(ByVal value As Boolean)
            unitEnabled = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by unitEAS, so the grid and GetNodeIPAndSend see the same flag.
    ''' </summary>
    Public Property EASAvailable() As Boolean
        Get
            Return unitEAS
        End Get
        Set(ByVal value As Boolean)
            unitEAS = value
        End Set
    End Property

    Public Property ResponseOverdueTime() As String
        Get
            Return unitResponseOverdueTime
        End Get
        Set(ByVal value As String)
            unitResponseOverdueTime = value
        End Set
    End Property

    Public Property Monitor() As String
        Get
            Return unitMonitor
        End Get
        Set(ByVal value As String)
            unitMonitor = value
        End Set
    End Property

    ''' <summary>
    ''' Like every property here, the setter stores the value without any check.
    ''' </summary>
    Public Property COMPort() As NetworkSubdivision.COMPortType
        Get
            Return unitCOMPort
        End Get
        Set(ByVal value As NetworkSubdivision.COMPortType)
            unitCOMPort = value
        End Set
    End Property
End Class
