Imports UTS_Core.UTSModule

Public Class StartTests
    <Fact>
    Sub InitializeSignsInAndLoadsTheLines()
        ' The expected values come from the demo database named by UTS_DB.
        Using app As UtsAppForm = SignedIn()
            Assert.Equal(1, app.Account.UserId)
            Assert.Equal("127.0.0.1", app.License.FtpHost)
            Assert.Equal({"Q1", "Q2", "Q3"}, app.ProductionLines.GetLineNames())
            Assert.Equal(2, app.ProductionLine("Q2").ID)
            ' The result record carries the same user id as the signed-in account.
            Assert.Equal(1, app.TestResult.UserID)
        End Using
    End Sub

    <Fact>
    Sub CancelAtSignInQuitsAndNoSignInFormLeavesTheUserUnset()
        Using app As New UtsAppForm
            Dim ex As Exception = Nothing
            ' With user Nothing, Answering clicks Cancel on the login form. Record.Exception
            ' captures the throw so the message can be checked.
            Answering(Sub() ex = Record.Exception(AddressOf app.Initialize), user:=Nothing)
            Assert.Equal("User Quit!", ex.Message)
        End Using
        ' The flag is shared state, so Finally restores it for tests that expect the login form.
        Login.LoginParams.IsShowLoginForm = False
        Try
            Using app As New UtsAppForm
                app.Initialize()
                Assert.Equal({"Q1", "Q2", "Q3"}, app.ProductionLines.GetLineNames())
                ' Without a sign-in, the lines still load but the user id stays 0.
                Assert.Equal(0, app.TestResult.UserID)
            End Using
        Finally
            Login.LoginParams.IsShowLoginForm = True
        End Try
    End Sub
End Class
