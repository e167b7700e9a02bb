Imports System.Net

''' <summary>
''' Carries the listener context of one incoming HTTP request, so the task can read its body and
''' write its reply.
''' </summary>
Class HttpRequestTaskParameter
    Inherits TaskParameter

    Public Sub New(context As HttpListenerContext)
        mContext = context
    End Sub

    Public ReadOnly Property Context() As HttpListenerContext
        Get
            Return mContext
        End Get
    End Property

    Private mContext As HttpListenerContext

End Class
