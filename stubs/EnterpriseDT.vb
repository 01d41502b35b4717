' Stand-in for edtFTPnet's FTPConnection, which no registry serves: the members the program calls,
' handing the work on to FluentFTP.
Imports FluentFTP

Namespace Global.EnterpriseDT.Net.Ftp
    Public Class FTPConnection
        Public ServerAddress As String
        Public UserName As String
        Public Password As String
        Public ServerDirectory As String
        Private Client As FtpClient

        Public Sub Connect()
            Client = New FtpClient(ServerAddress, UserName, Password)
            Client.Connect()
            If Not String.IsNullOrEmpty(ServerDirectory) Then Client.SetWorkingDirectory(ServerDirectory)
        End Sub

        Public Sub DownloadFile(ByVal LocalPath As String, ByVal RemoteFile As String)
            If Client.DownloadFile(LocalPath, RemoteFile) <> FtpStatus.Success Then
                Throw New IO.IOException("Download of " & RemoteFile & " failed")
            End If
        End Sub

        Public Sub Close()
            Client.Disconnect()
        End Sub
    End Class
End Namespace
