Imports UTS_Core.Database
Imports UTS_Core.UTSModule

''' <summary>
''' Steps the tests share: SQL on the demo database that tests/run.sh names in UTS_DB, and answers
''' to the dialogs that a test's own call opens.
''' </summary>
Friend Module TestSupport
    Function Sql(text As String, ParamArray values() As Object) As DataTable
        Using db As New DbExecutor(UtsDb.LocalDbType, UtsDb.LocalConnString)
            db.Open()
            Return db.ExecuteDataTable(text, values)
        End Using
    End Function

    ''' <summary>
    ''' Runs action while a timer signs in as user (Cancel where user is Nothing) and closes each
    ''' message box; gives the number of message boxes closed.
    ''' </summary>
    Function Answering(action As Action, Optional user As String = "demo") As Integer
        Dim messages As Integer = 0
        Using timer As New Timer With {.Interval = 50}
            AddHandler timer.Tick,
                Sub()
                    For Each form As Form In Application.OpenForms.OfType(Of Form).ToArray()
                        If TypeOf form Is Login.LoginForm Then
                            If user Is Nothing Then
                                form.CancelButton.PerformClick()
                            Else
                                form.Controls("TxtUser").Text = user
                                form.Controls("TxtPassword").Text = "demo"
                                form.AcceptButton.PerformClick()
                            End If
                        ElseIf form.GetType().Name = "MessageBoxForm" Then
                            messages += 1
                            form.Close()
                        End If
                    Next
                End Sub
            timer.Start()
            action()
        End Using
        Return messages
    End Function

    ''' <summary>A UtsAppForm started as FrmMain starts it, signed in as the demo user.</summary>
    Function SignedIn() As UtsAppForm
        Dim app As New UtsAppForm
        Answering(AddressOf app.Initialize)
        Return app
    End Function
End Module
