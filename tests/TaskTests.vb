''' <summary>
''' Checks the order Task.CompareTo gives when tasks are sorted: Immediately before Sooner before
''' WhenIdle, and within Immediately, level 0 before level 1 even where the level-1 task's latest
''' time is sooner, then the earlier latest time first. NamedTask only adds a name to read the order
''' back by, and its DoTask marks itself completed.
''' </summary>
Public Class TaskTests
    Private Class NamedTask
        Inherits Task
        Public ReadOnly Name As String

        Public Sub New(ByVal name As String, ByVal priorityType As PriorityType, ByVal priorityLevel As Integer, ByVal latest As Date)
            MyBase.New(Nothing, Date.Now, latest, priorityType, priorityLevel, False, Nothing)
            Me.Name = name
        End Sub

        Public Overrides Function DoTask() As TaskResult
            MarkAsCompleted()
            Return New TaskResult(True)
        End Function
    End Class

    <Fact>
    Public Sub PendingOrderRunsTheMostUrgentFirst()
        Dim soon As Date = Date.Now.AddMinutes(1)
        Dim later As Date = Date.Now.AddMinutes(5)
        Dim tasks As New List(Of NamedTask) From {
            New NamedTask("idle", PriorityType.WhenIdle, 0, soon),
            New NamedTask("sooner", PriorityType.Sooner, 0, soon),
            New NamedTask("now-late", PriorityType.Immediately, 0, later),
            New NamedTask("now-level1", PriorityType.Immediately, 1, soon),
            New NamedTask("now", PriorityType.Immediately, 0, soon)}
        tasks.Sort(Function(x, y) x.CompareTo(y))
        Assert.Equal({"now", "now-late", "now-level1", "sooner", "idle"}, tasks.Select(Function(t) t.Name).ToArray())
    End Sub
End Class
