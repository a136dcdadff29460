Imports UTS_Core.UTSModule

Public Class CheckRecorderTests
    ''' <summary>A station's test-log table holding Scratch twice, Dent once and a passed row.</summary>
    Private Shared Function FailedRowsTable(stationId As Integer) As String
        ' TableName pads both numbers to four digits, so project 9 and station 1 give
        ' TestLog_0009_0001. That keeps these rows apart from the 0001 and 0002 tables the commit
        ' tests write.
        Dim table As String = DbTableModel.Customer.TestLogTable.TableName(9, stationId)
        DbConnect.DbConnector.UtsCreateTestLogTableToLocal(table)
        Sql($"insert into {table} (TestResult, ErrorTips) values (0, 'Scratch'), (0, 'Scratch'), (0, 'Dent'), (1, 'Dent')")
        Return table
    End Function

    <Fact>
    Sub ReasonsComeMostFrequentFirst()
        Dim recorder As New CheckRecorder With {.TestLogTableName = FailedRowsTable(1)}
        recorder.ReloadFailString()
        recorder.Commit("Dent")
        recorder.Commit("Dent")
        recorder.Commit("Stain")
        ' Dent's failed row from the table plus two commits puts it ahead of Scratch's two rows.
        ' Stain, committed once and absent from the table, comes last.
        Assert.Equal({"Dent", "Scratch", "Stain"}, recorder.UpdateFailStrings())
    End Sub

    <Fact>
    Sub ReloadRules()
        ' A blank table name gives the reload nothing to read, so the counts from the commits must
        ' survive it.
        Dim recorder As New CheckRecorder With {.TestLogTableName = " "}
        recorder.Commit("dent")
        recorder.Commit("Scratch")
        recorder.Commit("Scratch")
        recorder.ReloadFailString()
        ' Reasons are kept case-sensitive: "dent" is counted apart from "Dent" here and again
        ' after the next reload.
        Assert.Equal({"Scratch", "dent"}, recorder.UpdateFailStrings())
        ' Reasons already counted take the table's counts, again at every reload.
        recorder.TestLogTableName = FailedRowsTable(2)
        recorder.ReloadFailString()
        recorder.ReloadFailString()
        recorder.Commit("Dent")
        Assert.Equal({"Scratch", "Dent", "dent"}, recorder.UpdateFailStrings())
    End Sub
End Class
