' Kinds of attenuation model stored in ModeloAtenuacion.TipoBuiltIn; a table model is 0.
Public Enum TipoModeloBuiltIn As Short
    Tabla = 0
End Enum
