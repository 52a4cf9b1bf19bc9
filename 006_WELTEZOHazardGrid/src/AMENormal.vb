' Fields of AMENormal (the rest of the class is in AME_Lineal.vb).
Partial Public Class AMENormal
    Private mvarScenario As EscenarioNormal
    Private mvarVariableType As WELTEZO.FileTypes.Enumeraciones.TipoVariable
End Class
