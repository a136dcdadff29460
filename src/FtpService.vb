' Wraps FluentFTP file transfers to one server whose host, port and credentials are fixed at
' construction. Each transfer opens its own client, lets it negotiate encryption automatically,
' connects, moves one file and disconnects, so no connection is kept between calls.
Imports FluentFTP

Public Class FtpService
    Private _ftpUser As String
    Private _ftpPwd As String
    Private _ftpPort As Integer
    Private _ftpHost As String

    Public Sub New(ByVal host As String, ByVal port As Integer, user As String, pwd As String)
        _ftpHost = host
        _ftpPort = port
        _ftpUser = user
        _ftpPwd = pwd
    End Sub
    Public Sub UploadFile(ByVal remotePath As String, loadPath As String)

        'loadPath 本地准备传输的文件路径 

        Using ftp As New FtpClient(_ftpHost, _ftpUser, _ftpPwd, _ftpPort)

            ftp.Config.EncryptionMode = FtpEncryptionMode.Auto
            ftp.Connect()
            ' Replaces any existing remote file and creates missing remote folders.
            ftp.UploadFile(loadPath, remotePath, FtpRemoteExists.Overwrite, True)
            ftp.Disconnect()
        End Using
    End Sub

    Public Sub DownloadFile(ByVal remotePath As String, loadPath As String)
        'loadPath 本地准备传输的文件路径 


        Using ftp As New FtpClient(_ftpHost, _ftpUser, _ftpPwd, _ftpPort)
            ftp.Config.EncryptionMode = FtpEncryptionMode.Auto
            ftp.Connect()
            ' If the local file already exists, the transfer resumes from its current length
            ' instead of starting over.
            ftp.DownloadFile(loadPath, remotePath, FtpLocalExists.Resume)
            ftp.Disconnect()
        End Using
    End Sub

End Class
