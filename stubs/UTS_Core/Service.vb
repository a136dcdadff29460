' Stand-in for UTS_Core's app registration: the app list and the app log in the local database.
Namespace UTSModule
    Public Class UtsRegistry
        ''' <summary>The UTS_SERVICE_INDEX environment variable, else 1.</summary>
        Public Shared Function DataServiceIndex() As Integer
            Dim index As Integer
            Return If(Integer.TryParse(Environment.GetEnvironmentVariable("UTS_SERVICE_INDEX"), index), index, 1)
        End Function
    End Class
End Namespace

Namespace UTSModule.Service
    ''' <summary>
    ''' One running app: its row in app_list and its queued lines for app_log.
    ''' </summary>
    Public Class AppRegister
        Private ReadOnly _serviceIndex As Integer
        Private ReadOnly _appName As String
        Private ReadOnly _appVersion As String
        Private ReadOnly _logQueue As New Concurrent.ConcurrentQueue(Of KeyValuePair(Of Date, String))

        Public Property ProjectName As String
        Public Property StationName As String
        Public Property TestPlan As String

        Public Shared Sub CreateAppListTable()
            UtsDb.Execute("create table if not exists app_list (ServiceIndex integer, AppName text, AppVersion text, ProjectName text, StationName text, TestPlan text, AliveTime text, primary key (ServiceIndex, AppName))")
        End Sub

        Public Shared Sub CreateAppLogTable()
            UtsDb.Execute("create table if not exists app_log (ServiceIndex integer, AppName text, LogTime text, Message text)")
        End Sub

        Public Sub New(serviceIndex As Integer, appName As String, appVersion As String)
            _serviceIndex = serviceIndex
            _appName = appName
            _appVersion = appVersion
        End Sub

        Public Sub AppendDebugLog(message As String)
            _logQueue.Enqueue(New KeyValuePair(Of Date, String)(Now, message))
        End Sub

        ''' <summary>Writes the app's row with the time now; an app keeps one row.</summary>
        Public Sub UpdateAliveTime()
            UtsDb.Execute("insert or replace into app_list values (@p0, @p1, @p2, @p3, @p4, @p5, @p6)",
                          _serviceIndex, _appName, _appVersion, ProjectName, StationName, TestPlan, Now.ToString("yyyy-MM-dd HH:mm:ss.fff"))
        End Sub

        ''' <summary>Writes the queued lines to app_log and empties the queue.</summary>
        Public Sub SaveLogQueueToDb()
            Dim item As KeyValuePair(Of Date, String) = Nothing
            While _logQueue.TryDequeue(item)
                UtsDb.Execute("insert into app_log values (@p0, @p1, @p2, @p3)",
                              _serviceIndex, _appName, item.Key.ToString("yyyy-MM-dd HH:mm:ss"), item.Value)
            End While
        End Sub
    End Class
End Namespace
