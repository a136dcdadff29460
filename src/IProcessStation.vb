''' <summary>
''' Notified with no arguments after UtsAppForm switches the current process station.
''' </summary>
Public Interface IProcessStation
    Sub StationChanged()
End Interface
