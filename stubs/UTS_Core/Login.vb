' Stand-in for UTS_Core's sign-in service: a plain dialog that checks the user name and password
' against the users table and hands back that user's info and FTP settings.
Namespace UTSModule.Login
    Public Class LoginParams
        Public Shared Property IsShowLoginForm As Boolean = True
    End Class

    Public Class UserInfo
        Public Property UserId As Integer
    End Class

    Public Class LoginForm
        Inherits Form

        Private ReadOnly _txtUser As New TextBox With {.Name = "TxtUser", .Location = New Point(90, 15), .Width = 150}
        Private ReadOnly _txtPassword As New TextBox With {.Name = "TxtPassword", .Location = New Point(90, 45), .Width = 150, .UseSystemPasswordChar = True}

        Public Property UserLoginInfo As UserInfo
        Public Property UserLicense As License.License

        Public Sub New()
            Text = "Sign in"
            ClientSize = New Size(260, 120)
            FormBorderStyle = FormBorderStyle.FixedDialog
            StartPosition = FormStartPosition.CenterScreen
            Dim btnOk As New Button With {.Text = "OK", .Location = New Point(90, 80)}
            Dim btnCancel As New Button With {.Text = "Cancel", .Location = New Point(170, 80), .DialogResult = DialogResult.Cancel}
            AddHandler btnOk.Click, AddressOf BtnOk_Click
            Controls.AddRange({New Label With {.Text = "User", .Location = New Point(15, 18), .Width = 70}, _txtUser,
                               New Label With {.Text = "Password", .Location = New Point(15, 48), .Width = 70}, _txtPassword,
                               btnOk, btnCancel})
            AcceptButton = btnOk
            CancelButton = btnCancel
        End Sub

        ''' <summary>A wrong user name or password keeps the dialog open.</summary>
        Private Sub BtnOk_Click(sender As Object, e As EventArgs)
            Dim table As DataTable = UtsDb.Query("select * from users where UserName = @p0 and Password = @p1", _txtUser.Text, _txtPassword.Text)
            If table.Rows.Count = 0 Then
                MsgBox("用户名或密码错误")
                Return
            End If
            Dim row As DataRow = table.Rows(0)
            UserLoginInfo = New UserInfo With {.UserId = CInt(row("UserId"))}
            UserLicense = New License.License With {.FtpHost = CStr(row("FtpHost")), .FtpPort = CInt(row("FtpPort")),
                                                    .FtpUser = CStr(row("FtpUser")), .FtpPwd = CStr(row("FtpPwd"))}
            DialogResult = DialogResult.OK
        End Sub
    End Class
End Namespace

Namespace UTSModule.License
    Public Class License
        Public Property FtpHost As String
        Public Property FtpPort As Integer
        Public Property FtpUser As String
        Public Property FtpPwd As String
    End Class
End Namespace
