''' <summary>
''' Names three kinds of AME, with integer values 0, 1 and 2 in declaration order.
''' </summary>
Public Enum TipoAME As Integer
    Normal
    Parametrico
    Lineal
End Enum
