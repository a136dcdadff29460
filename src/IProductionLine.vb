''' <summary>
''' Callback with no arguments signalling that the production line selection changed.
''' </summary>
Public Interface IProductionLine
    Sub ProductionLineChanged()
End Interface
