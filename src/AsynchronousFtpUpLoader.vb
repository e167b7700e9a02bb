''' <summary>
''' Fetches one file from a player's FTP server on a pool thread, such as the screen capture that
''' RequestScreenCapture asks the player for, which lands in the web images folder.
''' </summary>
Class AsynchronousFtpUpLoader
    Private ReadOnly mHostName As String
    Private ReadOnly mUsername As String
    Private ReadOnly mPassword As String
    Private ReadOnly mLocalFile As String
    Private ReadOnly mRemoteFile As String
    Private ReadOnly mPlayer As String

    Public Sub New(ByVal HostName As String, ByVal Username As String, ByVal Password As String, ByVal LocalFile As String, ByVal RemoteFile As String, ByVal Player As String)
        mHostName = HostName
        mUsername = Username
        mPassword = Password
        mLocalFile = LocalFile
        mRemoteFile = RemoteFile
        mPlayer = Player
    End Sub

    ''' <summary>
    ''' A WaitCallback for ThreadPool.QueueUserWorkItem; the state is not used.
    ''' </summary>
    Public Sub DownloadFile(ByVal state As Object)
        Dim client As New FTPclient(mHostName, mUsername, mPassword)
        If client.Download(mRemoteFile, mLocalFile, True) Then
            SaveLog("Downloaded " & mRemoteFile & " from " & mPlayer)
        Else
            SaveLog("Error downloading " & mRemoteFile & " from " & mPlayer)
        End If
    End Sub
End Class
