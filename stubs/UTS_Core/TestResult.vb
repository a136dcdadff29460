' Stand-in for UTS_Core's test result: one row of a station's test-log table.
Imports UTS_Core.UTSModule.DbTableModel.Customer

Namespace UTSModule.Test
    Public Class TestResult
        ''' <summary>Stored as a number: a failure 0, a pass 1.</summary>
        Public Enum TestResultEnum
            Fail = 0
            Pass = 1
        End Enum

        Public Property UserID As Integer
        Public Property ServiceID As Integer
        Public Property AppName As String
        Public Property TestPlan As String
        Public Property ProductionLineID As Integer
        Public Property StartTime As Date
        Public Property DUT_SN As String
        Public Property TestResult As TestResultEnum
        Public Property OrderID As Integer = -1

        Private ReadOnly _customRecords As New Dictionary(Of String, String)

        ''' <summary>Clears what belongs to one serial; the user, service, app and test plan stay.</summary>
        Public Sub ResetTestResult()
            ProductionLineID = 0
            StartTime = Nothing
            DUT_SN = String.Empty
            TestResult = TestResultEnum.Fail
            OrderID = -1
            _customRecords.Clear()
        End Sub

        Public Sub AddCustomRecord(name As String, value As String)
            _customRecords(name) = value
        End Sub

        ''' <summary>The row by column name; custom records go into CustomRecord as name=value;...</summary>
        Public Function ToStringDictionary() As Dictionary(Of String, String)
            Return New Dictionary(Of String, String) From {
                {TestLogTable.ColNamesEnum.UserID.ToString(), UserID.ToString()},
                {TestLogTable.ColNamesEnum.ServiceID.ToString(), ServiceID.ToString()},
                {TestLogTable.ColNamesEnum.AppName.ToString(), AppName},
                {TestLogTable.ColNamesEnum.TestPlan.ToString(), TestPlan},
                {TestLogTable.ColNamesEnum.ProductionLineID.ToString(), ProductionLineID.ToString()},
                {TestLogTable.ColNamesEnum.StartTime.ToString(), StartTime.ToString("yyyy-MM-dd HH:mm:ss")},
                {TestLogTable.ColNamesEnum.DUT_SN.ToString(), DUT_SN},
                {TestLogTable.ColNamesEnum.TestResult.ToString(), CInt(TestResult).ToString()},
                {TestLogTable.ColNamesEnum.OrderID.ToString(), OrderID.ToString()},
                {TestLogTable.ColNamesEnum.CustomRecord.ToString(), String.Join(";", _customRecords.Select(Function(kv) $"{kv.Key}={kv.Value}"))}
            }
        End Function
    End Class
End Namespace
