''' <summary>
''' Counts tested units and pushes each new value to registered observers, in registration order. A
''' pass or fail raises its own count, the valid count and the total, then recomputes yield as
''' passes over valid units times 100. An invalid unit raises only its own count and the total,
''' leaving yield unchanged. Example: 3 passes, 1 fail and 2 invalids give valid 4, total 6 and
''' yield 75. The division never sees zero, because valid is incremented first. Observers receive
''' the specific count first, then valid, total and yield.
''' </summary>
Public Class Statistics
    Private _checkCount As Integer = 0
    Private _invalidCount As Integer
    Private _validCount As Integer
    Private _failCount As Integer = 0
    Private _passCount As Integer = 0
    Private _yield As Double

    Private ReadOnly _observerList As New List(Of IStatisticsObserver)
    Public ReadOnly Property CheckCount As Integer
        Get
            Return _checkCount
        End Get
    End Property
    Public ReadOnly Property InvalidCount As Integer
        Get
            Return _invalidCount
        End Get
    End Property
    Public ReadOnly Property FailCount As Integer
        Get
            Return _failCount
        End Get
    End Property

    Public ReadOnly Property PassCount As Integer
        Get
            Return _passCount
        End Get
    End Property


    Public Sub AddFailCount()
        _failCount += 1
        UpdateFailCount(_failCount)
        _validCount += 1
        UpdateValidCount(_validCount)
        _checkCount += 1
        UpdateSumCount(_checkCount)

        _yield = _passCount / _validCount * 100
        UpdateYield(_yield)
    End Sub

    Public Sub AddPassCount()
        _passCount += 1
        UpdatePassCount(_passCount)
        _validCount += 1
        UpdateValidCount(_validCount)
        _checkCount += 1
        UpdateSumCount(_checkCount)

        _yield = _passCount / _validCount * 100
        UpdateYield(_yield)
    End Sub


    Public Sub AddInvalidCount()
        _invalidCount += 1
        UpdateInvalidCount(_invalidCount)

        _checkCount += 1
        UpdateSumCount(_checkCount)
    End Sub

    Public Sub AddStatisticsObserver(observer As IStatisticsObserver)
        _observerList.Add(observer)
    End Sub

    Public Sub RemoveStatisticsObserver(observer As IStatisticsObserver)
        _observerList.Remove(observer)
    End Sub

    Public Sub ClearStatisticsObserver()
        _observerList.Clear()
    End Sub

    Private Sub UpdateFailCount(ByVal count As Integer)
        For Each observer As IStatisticsObserver In _observerList
            observer.UpdateFailCount(count)
        Next
    End Sub

    Private Sub UpdatePassCount(ByVal count As Integer)
        For Each observer As IStatisticsObserver In _observerList
            observer.UpdatePassCount(count)
        Next
    End Sub

    Private Sub UpdateValidCount(ByVal count As Integer)
        For Each observer As IStatisticsObserver In _observerList
            observer.UpdateValidCount(count)
        Next
    End Sub

    Private Sub UpdateInvalidCount(ByVal count As Integer)
        For Each observer As IStatisticsObserver In _observerList
            observer.UpdateInvalidCount(count)
        Next
    End Sub

    Private Sub UpdateSumCount(ByVal count As Integer)

        For Each observer As IStatisticsObserver In _observerList
            observer.UpdateSumCount(count)
        Next
    End Sub

    Private Sub UpdateYield(ByVal [yield] As Double)
        For Each observer As IStatisticsObserver In _observerList
            observer.UpdateYield([yield])
        Next
    End Sub

End Class
