''' <summary>
''' Tests that disposing a signed-in app writes the station-change log row queued by LoadStation,
''' and that refreshing the alive time keeps a single app_list row with a newer value. Both tests
''' start from SignedIn and read the demo database through Sql.
''' </summary>
Public Class RegistrationTests
    <Fact>
    Sub DisposeWritesTheQueuedLog()
        ' The query runs again before and after, so the assertion counts only the row this test
        ' adds.
        Dim count = Function() Sql("select * from app_log where Message = 'Station Changed,PN:KX-7,SN:B1.'").Rows.Count
        Dim app As UtsAppForm = SignedIn()
        Dim before As Integer = count()
        app.LoadStation("KX-7", "B1")
        app.Dispose()
        Assert.Equal(before + 1, count())
    End Sub

    <Fact>
    Sub AliveTimeKeepsOneRowPerApp()
        Using app As UtsAppForm = SignedIn()
            ' Single throws on zero or several rows, which enforces the one-row rule.
            Dim row = Function() Sql("select * from app_list").Rows.Cast(Of DataRow).Single()
            app.Register.UpdateAliveTime()
            Dim first As String = CStr(row()("AliveTime"))
            ' The pause lets the second stamp differ; an ordinal text comparison needs the later
            ' time to sort after the first.
            Threading.Thread.Sleep(20)
            app.Register.UpdateAliveTime()
            Assert.True(String.CompareOrdinal(CStr(row()("AliveTime")), first) > 0)
        End Using
    End Sub
End Class
