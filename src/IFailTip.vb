''' <summary>
''' Callback contract that takes a whole array of failure-reason strings in one call.
''' </summary>
Public Interface IFailTip
    Sub UpdateFailTips(ByVal failTips() As String)
End Interface
