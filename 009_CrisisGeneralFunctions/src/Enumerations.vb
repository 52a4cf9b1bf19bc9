' Defines small integer codes for site layout, earthquake process, source geometry and distance
' measure. Several member names share one value, so alternative spellings compare equal. A
' function turns a distance code into an English label.
Option Strict On
Option Explicit On

Imports System
<CLSCompliant(True)> Public Module Enumerations
    <CLSCompliant(True)> Public Enum TipoSitios
        Malla = 0
        Lista = 1
        Rejilla = 0
        ArchivoSitios = 1
    End Enum
    <CLSCompliant(True)> Public Enum TipoProceso
        Poisson = 1
        Característico = 2
        nepoisson = 1
        Caracteristico = 2
    End Enum
    <CLSCompliant(True)> Public Enum TipoSource
        Area = 0
        Linea = 1
        Punto = 2
        areal = 0
        lineal = 1
        Puntual = 2
    End Enum
    <CLSCompliant(True)> Public Enum TipoDistancia
        Focal = 1
        Epicentral = 2
        JyB = 3
        Rrup = 4
        RR = 1
        Rhipo = 1
        EPI = 2
        Repi = 2
        DistanciaEpicentral = 2
        JB = 3
        Rjb = 3
        DistRJB = 3
        Meanoflog = 4
    End Enum
    ''' <summary>
    ''' Aliases share values, so Rhipo or RR yield the focal label and Meanoflog yields the rupture
    ''' label. Any value outside 1 to 4 gives an empty string.
    ''' </summary>
    Public Function NombreDistancia(ByVal Tipo As TipoDistancia) As String
        Select Case Tipo
            Case TipoDistancia.Focal
                Return "Focal Distance"
            Case TipoDistancia.Epicentral
                Return "Epicentral distance"
            Case TipoDistancia.JyB
                Return "Joyner and Boore Distance"
            Case TipoDistancia.Rrup
                Return "Closest distance to rupture area"
            Case Else
                Return ""
        End Select
    End Function
End Module
