''' <summary>
''' Two CLS-compliant integer enumerations, one classifying losses and one listing selection
''' criteria.
''' </summary>
<CLSCompliant(True)>
Public Enum ClaseDePerdida As Integer
    Total = 1
    ''' <summary>
    ''' Fisica shares value 1 with Total, so the two compare equal at runtime.
    ''' </summary>
    Fisica = 1
    Retenida = 2
    Humana = 3
End Enum

<CLSCompliant(True)>
Public Enum Criterio As Integer
    MayorPerdida = 1
    MayorPerdidaFrecuencia = 2
    VaR = 3
End Enum
