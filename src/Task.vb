''' <summary>
''' How soon a task runs: Immediately while fewer than the absolute maximum are active, Sooner
''' while fewer than the preferred maximum are, WhenIdle only when nothing else is active.
''' </summary>
Public Enum PriorityType
    Immediately
    Sooner
    WhenIdle
End Enum

''' <summary>
''' What a task hands to the code that runs it.
''' </summary>
Public Class TaskParameter
End Class

Public Class TaskResult
    Public ReadOnly Success As Boolean

    Public Sub New(ByVal success As Boolean)
        Me.Success = success
    End Sub
End Class

''' <summary>
''' A piece of the server's work, run on a pool thread between Earliest and Latest; one that must
''' complete still runs after Latest.
''' </summary>
Friend MustInherit Class Task
    Implements IComparable(Of Task)

    Public ReadOnly Server As ServerProcess
    Public ReadOnly Earliest As DateTime
    Public ReadOnly Latest As DateTime
    Public ReadOnly PriorityType As PriorityType
    Public ReadOnly PriorityLevel As Integer
    Public ReadOnly MustComplete As Boolean
    Public ReadOnly Parameter As TaskParameter
    Public Result As TaskResult
    Private mIsComplete As Boolean

    Public Sub New(ByVal server As ServerProcess, ByVal earliest As DateTime, ByVal latest As DateTime, ByVal priorityType As PriorityType, ByVal priorityLevel As Integer, ByVal mustComplete As Boolean, ByVal parameter As TaskParameter)
        Me.Server = server
        Me.Earliest = earliest
        Me.Latest = latest
        Me.PriorityType = priorityType
        Me.PriorityLevel = priorityLevel
        Me.MustComplete = mustComplete
        Me.Parameter = parameter
    End Sub

    Public ReadOnly Property IsComplete() As Boolean
        Get
            Return Threading.Volatile.Read(mIsComplete)
        End Get
    End Property

    Public Sub MarkAsCompleted()
        Threading.Volatile.Write(mIsComplete, True)
    End Sub

    Public MustOverride Function DoTask() As TaskResult

    ''' <summary>
    ''' The pending list runs from the most urgent task: by PriorityType, then the lower
    ''' PriorityLevel, then the earlier Latest.
    ''' </summary>
    Public Function CompareTo(ByVal other As Task) As Integer Implements IComparable(Of Task).CompareTo
        If PriorityType <> other.PriorityType Then Return PriorityType.CompareTo(other.PriorityType)
        If PriorityLevel <> other.PriorityLevel Then Return PriorityLevel.CompareTo(other.PriorityLevel)
        Return Latest.CompareTo(other.Latest)
    End Function
End Class
