' Stand-in for UTS_Core's database access: one SQLite file through Mono.Data.Sqlite.
Imports Mono.Data.Sqlite
Imports UTS_Core.Database

Namespace Database
    ''' <summary>
    ''' Runs SQL on one connection. Values are bound as @p0, @p1 ... in the order given.
    ''' </summary>
    Public Class DbExecutor
        Implements IDisposable

        Public Enum DbTypeEnum
            SQLite
        End Enum

        Private ReadOnly _connection As SqliteConnection

        ''' <summary>Only SQLite is kept by this stand-in, so dbType is not read.</summary>
        Public Sub New(dbType As DbTypeEnum, connString As String)
            _connection = New SqliteConnection(connString)
        End Sub

        Public Sub Open()
            _connection.Open()
        End Sub

        Public Sub Close()
            _connection.Close()
        End Sub

        Public Function ExecuteDataTable(sql As String, ParamArray values() As Object) As DataTable
            Dim table As New DataTable
            Using adapter As New SqliteDataAdapter(Command(sql, values))
                adapter.Fill(table)
            End Using
            Return table
        End Function

        Friend Function ExecuteNonQuery(sql As String, ParamArray values() As Object) As Integer
            Using cmd As SqliteCommand = Command(sql, values)
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Private Function Command(sql As String, values() As Object) As SqliteCommand
            Dim cmd As New SqliteCommand(sql, _connection)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue($"@p{i}", values(i))
            Next
            Return cmd
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            _connection.Dispose()
        End Sub
    End Class
End Namespace

Namespace UTSModule
    ''' <summary>
    ''' The local database: the file that the UTS_DB environment variable names, else uts.db beside
    ''' this library. A missing file is created from uts_demo.sql.
    ''' </summary>
    Public Class UtsDb
        ''' <summary>The folder of this library, where uts_demo.sql and the packets lie.</summary>
        Friend Shared ReadOnly Property Folder As String = IO.Path.GetDirectoryName(GetType(UtsDb).Assembly.Location)

        Public Shared ReadOnly Property LocalDbType As DbExecutor.DbTypeEnum = DbExecutor.DbTypeEnum.SQLite

        Private Shared ReadOnly _createLock As New Object

        Public Shared ReadOnly Property LocalConnString As String
            Get
                Dim path As String = Environment.GetEnvironmentVariable("UTS_DB")
                If String.IsNullOrEmpty(path) Then path = IO.Path.Combine(Folder, "uts.db")
                Dim connString As String = $"Data Source={path};Version=3"
                SyncLock _createLock
                    If Not IO.File.Exists(path) Then
                        Dim script As String = IO.File.ReadAllText(IO.Path.Combine(Folder, "uts_demo.sql"))
                        Using db As New DbExecutor(LocalDbType, connString)
                            db.Open()
                            db.ExecuteNonQuery(script)
                        End Using
                    End If
                End SyncLock
                Return connString
            End Get
        End Property

        Friend Shared Function Query(sql As String, ParamArray values() As Object) As DataTable
            Using db As New DbExecutor(LocalDbType, LocalConnString)
                db.Open()
                Return db.ExecuteDataTable(sql, values)
            End Using
        End Function

        Friend Shared Function Execute(sql As String, ParamArray values() As Object) As Integer
            Using db As New DbExecutor(LocalDbType, LocalConnString)
                db.Open()
                Return db.ExecuteNonQuery(sql, values)
            End Using
        End Function
    End Class
End Namespace
