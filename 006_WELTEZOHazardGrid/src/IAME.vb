' A hazard file: query half (IAMEGeneral) plus open/close half (IAMEParticular) and the loaded scenario.
Public Interface IAME
    Inherits IAMEGeneral, IAMEParticular
    ReadOnly Property CurrentScenario() As Object
End Interface

''' <summary>
''' Built-in attenuation model kinds as stored in TipoBuiltIn; a table model is 0.
''' </summary>
Public Enum TipoModeloBuiltIn As Short
    Tabla = 0
End Enum
