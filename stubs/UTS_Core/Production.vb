' Stand-in for UTS_Core's production data: lines, SN rules and orders from the local database.
Namespace UTSModule.Production
    Public Class ProductionLine
        Public Property ID As Integer
    End Class

    Public Class ProductionLines
        Private ReadOnly _lines As New Dictionary(Of String, ProductionLine)

        Public Sub LoadProductionLines()
            _lines.Clear()
            For Each row As DataRow In UtsDb.Query("select ID, Name from production_lines order by ID").Rows
                _lines(CStr(row("Name"))) = New ProductionLine With {.ID = CInt(row("ID"))}
            Next
        End Sub

        Public Function GetLineNames() As String()
            Return _lines.Keys.ToArray()
        End Function

        ''' <summary>Throws when no loaded line has this name.</summary>
        Default Public ReadOnly Property Item(name As String) As ProductionLine
            Get
                If Not _lines.ContainsKey(name) Then Throw New Exception($"未找到生产线[{name}]")
                Return _lines(name)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' One order's serials SnStart..SnEnd at one project's station. A serial belongs to the rule when
    ''' it has SnStart's form: the same length and the same letters before its first digit.
    ''' </summary>
    Public Class SnRule
        Public ReadOnly Property ProjectIndex As Integer
        Public ReadOnly Property StationID As Integer
        Public ReadOnly Property OrderID As Integer = -1
        Public ReadOnly Property SnStart As String = String.Empty
        Public ReadOnly Property SnEnd As String = String.Empty
        Public ReadOnly Property IsInitialized As Boolean

        Public Sub New()
        End Sub

        Friend Sub New(row As DataRow)
            ProjectIndex = CInt(row("ProjectIndex"))
            StationID = CInt(row("StationID"))
            OrderID = CInt(row("OrderID"))
            SnStart = CStr(row("SnStart"))
            SnEnd = CStr(row("SnEnd"))
            IsInitialized = True
        End Sub

        Public Function CheckOrder(projectIndex As Integer, stationId As Integer, sn As String) As Boolean
            Return IsInitialized AndAlso projectIndex = Me.ProjectIndex AndAlso stationId = Me.StationID AndAlso
                sn.Length = SnStart.Length AndAlso Prefix(sn) = Prefix(SnStart)
        End Function

        Public Function CheckSn(sn As String) As Boolean
            Return String.CompareOrdinal(sn, SnStart) >= 0 AndAlso String.CompareOrdinal(sn, SnEnd) <= 0
        End Function

        Private Shared Function Prefix(sn As String) As String
            Return New String(sn.TakeWhile(Function(c) Not Char.IsDigit(c)).ToArray())
        End Function
    End Class

    ''' <summary>An order found in the database; OrderID -1 where none was found.</summary>
    Public Class Order
        Public Property OrderID As Integer = -1

        Public ReadOnly Property IsInitialized As Boolean
            Get
                Return OrderID <> -1
            End Get
        End Property
    End Class

    Public Class CustomerOrder
        Inherits Order
    End Class

    Public Class InternalOrder
        Inherits Order
    End Class
End Namespace
