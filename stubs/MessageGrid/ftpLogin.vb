' Stand-in for MessageGrid.ftpLogin, outside code that is not part of this project:
' it checks a user's password by logging in to the FTP server on this machine.
Public Class ftpLogin
    Public ReadOnly login As Boolean

    Public Sub New(ByVal user As String, ByVal password As String, ByVal role As String)
        Dim request As FtpWebRequest = CType(WebRequest.Create("ftp://localhost/"), FtpWebRequest)
        request.Method = WebRequestMethods.Ftp.PrintWorkingDirectory
        request.Credentials = New NetworkCredential(user, password)
        Try
            request.GetResponse().Close()
            login = True
        Catch ex As WebException
            login = False
        End Try
    End Sub
End Class
