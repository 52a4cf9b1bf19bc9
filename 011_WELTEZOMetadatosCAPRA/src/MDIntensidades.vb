Imports System.Xml.Serialization
''' <summary>
''' Estructura de un parámetro de intensidad individual
''' </summary>
<Serializable(), CLSCompliant(True)> _
Public Structure MDIntensidades
    ''' <summary>
    ''' Descripción del parámetro de intensidad
    ''' </summary>
    Public Descripcion As String
    ''' <summary>
    ''' Unidades en las que se expresa el parámetro
    ''' </summary>
    Public Unidades As String
    ''' <summary>
    ''' Identificador de la intensidad
    ''' </summary>
    <XmlAttribute()> _
    Public id As Integer

    ''' <summary>
    ''' Copies only Descripcion and Unidades; id keeps this instance's own value, so callers that
    ''' need matching ids must set them separately.
    ''' </summary>
    Public Sub IgualaCon(ByVal newInt As MDIntensidades)
        Descripcion = newInt.Descripcion
        Unidades = newInt.Unidades
    End Sub
End Structure
