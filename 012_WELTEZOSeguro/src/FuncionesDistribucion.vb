''' <summary>
''' Declares three CLS-compliant enumerations, and the values of TiposLimiteCombinado are built from
''' the TiposRubro numbers.
''' </summary>
<CLSCompliantAttribute(True)> _
Public Enum TiposPoliza
    NINGUNA = 0
    Independientes = 1
    SemiAgrupadas
    Agrupadas
    RIESGO_UNICO
    AGREGADO_ANUAL
    Generica
End Enum

<CLSCompliantAttribute(True)> _
Public Enum TiposRubro
    ''' <summary>
    ''' Members after Edificio count up by one, so Contenidos is 2, Consecuencial 3, Convenio 4 and
    ''' Combinado 6.
    ''' </summary>
    Edificio = 1
    Contenidos
    Consecuencial
    Convenio
    Humana
    Combinado
End Enum

<CLSCompliantAttribute(True)> _
Public Enum TiposLimiteCombinado As Integer
    ValoresTotales = 0
    LimitesIndependientes = 1
    ''' <summary>
    ''' Each combined value joins the TiposRubro numbers of its parts in rising order, so Edificio 1
    ''' with Contenidos 2 gives 12.
    ''' </summary>
    EdifCont = 12
    EdifConsec = 13
    EdifConvenio = 14
    ContConsec = 23
    ContConv = 24
    ConsecConv = 34
    EdifContConsec = 123
    EdifContConvenio = 124
    ContConsecConvenio = 234
End Enum
