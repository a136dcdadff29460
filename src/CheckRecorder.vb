' Tallies failure reasons in memory and hands them back ranked by frequency. Commit adds one per
' reason as tests fail. ReloadFailString seeds or overwrites the counts from the failed rows of
' the local test log table named by TestLogTableName. UpdateFailStrings returns the reasons
' ordered from most to least frequent.
Imports UTS_Core
Imports UTS_Core.UTSModule
Imports UTS_Core.Database

Public Class CheckRecorder
    ''' <summary>
    ''' Maps each failure reason to how many times it was seen; the default string comparer makes
    ''' keys case-sensitive.
    ''' </summary>
    Private ReadOnly _failTipDictionary As New Dictionary(Of String, Integer)
    Private _TestLogTableName As String

    Public Property TestLogTableName As String
        Set(value As String)
            _TestLogTableName = value
        End Set
        Get
            Return _TestLogTableName
        End Get
    End Property
    ''' <summary>
    ''' A reason not seen before starts at 1; a Nothing reason makes the dictionary throw.
    ''' </summary>
    Public Sub Commit(ByVal failTip As String)
        If _failTipDictionary.ContainsKey(failTip) Then
            _failTipDictionary(failTip) += 1
        Else
            _failTipDictionary.Add(failTip, 1)
        End If
    End Sub

    Public Function UpdateFailStrings() As String()
        Dim failStrings As New List(Of String)
        ' Example: committing A, A, then B yields {A, B}.
        For Each kv As KeyValuePair(Of String, Integer) In _failTipDictionary.OrderByDescending(Function(x) x.Value)
            failStrings.Add(kv.Key)
        Next

        Return failStrings.ToArray()
    End Function

    Public Sub ReloadFailString()
        ' A blank table name makes this a no-op, so TestLogTableName must be set first.
        If Not String.IsNullOrWhiteSpace(TestLogTableName) Then
            Using connector As New DbExecutor(UtsDb.LocalDbType, UtsDb.LocalConnString)
                connector.Open()
                ' Counts failed rows (TestResult '0') per ErrorTips value. Formatting the enum
                ' member gives its name, which serves as the column name, and backticks in the
                ' table name are doubled to keep the quoted identifier intact.
                Dim sqlString As String = String.Format("select `{0}`,count(*) as count from `{1}` where `TestResult` = '0' group by `{2}` order by count", DbTableModel.Customer.TestLogTable.ColNamesEnum.ErrorTips, TestLogTableName.Replace("`", "``"), DbTableModel.Customer.TestLogTable.ColNamesEnum.ErrorTips)

                Dim table As DataTable = connector.ExecuteDataTable(sqlString)
                For Each row As DataRow In table.Rows
                    ' A reason that is already counted takes the table's count.
                    _failTipDictionary(row(String.Format("{0}", DbTableModel.Customer.TestLogTable.ColNamesEnum.ErrorTips)).ToString()) = CInt(row("count"))
                Next
                connector.Close()
            End Using

        End If
    End Sub

End Class
