' Stand-in for UTS_Core's table model and connector: SN rules, orders and test-log rows in the
' local SQLite database.
Namespace UTSModule.DbTableModel.Customer
    Public Class TestLogTable
        ''' <summary>The columns of a test-log row, as the test result fills them.</summary>
        Public Enum ColNamesEnum
            UserID
            ServiceID
            AppName
            TestPlan
            ProductionLineID
            StartTime
            DUT_SN
            TestResult
            OrderID
            ErrorTips
            CustomRecord
        End Enum

        Public Shared Function TableName(projectIndex As Integer, stationId As Integer) As String
            Return $"TestLog_{projectIndex:D4}_{stationId:D4}"
        End Function
    End Class
End Namespace

Namespace UTSModule.DbConnect
    Public Class DbConnector
        ''' <summary>The rule of this project's station that the serial's form belongs to, else a
        ''' rule that is not initialized.</summary>
        Public Shared Function SearchSnRulesByBarcodeSn(projectIndex As Integer, stationId As Integer, sn As String) As Production.SnRule
            Dim table As DataTable = UtsDb.Query("select * from sn_rules where ProjectIndex = @p0 and StationID = @p1", projectIndex, stationId)
            For Each row As DataRow In table.Rows
                Dim rule As New Production.SnRule(row)
                If rule.CheckOrder(projectIndex, stationId, sn) Then Return rule
            Next
            Return New Production.SnRule
        End Function

        Public Shared Function SearchCustomerOrder(orderId As Integer) As Production.CustomerOrder
            Return New Production.CustomerOrder With {.OrderID = FoundOrderID("customer_orders", orderId)}
        End Function

        Public Shared Function SearchInternalOrder(orderId As Integer) As Production.InternalOrder
            Return New Production.InternalOrder With {.OrderID = FoundOrderID("internal_orders", orderId)}
        End Function

        ''' <summary>The order's ID where the table holds it, else -1.</summary>
        Private Shared Function FoundOrderID(table As String, orderId As Integer) As Integer
            Return If(UtsDb.Query($"select OrderID from {table} where OrderID = @p0", orderId).Rows.Count > 0, orderId, -1)
        End Function

        Public Shared Sub UpdateOrderStatus(orderId As Integer, status As Integer)
            UtsDb.Execute("update customer_orders set Status = @p1 where OrderID = @p0", orderId, status)
        End Sub

        ''' <summary>Saves one row: each key is a column, each value a parameter.</summary>
        Public Shared Sub SaveTestRecord(tableName As String, record As Dictionary(Of String, String))
            Dim columns As String = String.Join(",", record.Keys.Select(Function(k) $"`{k}`"))
            Dim params As String = String.Join(",", record.Keys.Select(Function(k, i) $"@p{i}"))
            UtsDb.Execute($"insert into `{tableName}` ({columns}) values ({params})", record.Values.ToArray())
        End Sub

        Public Shared Sub UtsCreateTestLogTableToLocal(tableName As String)
            Dim columns = [Enum].GetNames(GetType(DbTableModel.Customer.TestLogTable.ColNamesEnum)).
                Select(Function(n) $"`{n}` {If(n = "TestResult", "integer", "text")}")
            UtsDb.Execute($"create table if not exists `{tableName}` (ID integer primary key autoincrement, {String.Join(",", columns)})")
        End Sub
    End Class
End Namespace
