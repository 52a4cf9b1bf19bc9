''' <summary>
''' Declares an enumeration of variable types and a function that returns the byte size of each
''' basic type; aliases share values with basic types, so they get the same sizes.
''' </summary>
<Serializable(), CLSCompliant(True)> _
Public Module Enumeraciones
  ''' <summary>Enumeracion para tipos de variables</summary>
  <Serializable(), CLSCompliant(True)> _
  Public Enum TipoVariable
    TipoVacio
    TipoByte
    TipoShort
    TipoInteger
    TipoSingle
    TipoDouble
    TipoLong
    ''' <summary>
    ''' Aliases reuse values: TipoEntero sizes as TipoSingle (4 bytes), Continua as TipoDouble (8).
    ''' </summary>
    TipoEntero = TipoSingle
    Continua = TipoDouble
    Functional = TipoDouble
    TypeDEMX = TipoDouble
    Paramétrica = TipoDouble
    GrillaGRN = TipoSingle
  End Enum

  Public Function TamañoEnBytes(ByVal tv As TipoVariable) As Long
    Select Case tv
      Case TipoVariable.TipoByte
        Return 1
      Case TipoVariable.TipoDouble
        Return 8
      Case TipoVariable.TipoInteger
        Return 4
      Case TipoVariable.TipoLong
        Return 8
      Case TipoVariable.TipoShort
        Return 2
      Case TipoVariable.TipoSingle
        Return 4
      ' TipoVacio and any undeclared numeric value yield 0.
      Case Else
        Return 0
    End Select

  End Function
End Module
