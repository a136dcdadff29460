''' <summary>
''' Gets new totals, not deltas, from Statistics; yield arrives as a percentage from 0 to 100.
''' </summary>
Public Interface IStatisticsObserver
    Sub UpdateFailCount(ByVal failCount As Integer)

    Sub UpdatePassCount(ByVal passCount As Integer)

    Sub UpdateValidCount(ByVal validCount As Integer)
    Sub UpdateInvalidCount(ByVal invalidCount As Integer)

    Sub UpdateSumCount(ByVal sumCount As Integer)

    Sub UpdateYield(ByVal yield As Double)

End Interface
