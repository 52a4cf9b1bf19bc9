' A hazard file: query half (IAMEGeneral) plus open/close half (IAMEParticular) and the loaded scenario.
Public Interface IAME
    Inherits IAMEGeneral, IAMEParticular
    ReadOnly Property CurrentScenario() As Object
End Interface
