''' <summary>
''' Clase que almacena las temporalidades (activas) para las cuales se deben ejecutar el cálculo
''' </summary>
''' <remarks></remarks>
Public Class Temporalidad
    ''' <summary>
    ''' Numbered from 1. Slot 0 is never written, so it stays False, and Count is the upper bound.
    ''' </summary>
    Private mvarTempo() As Boolean

    ''' <summary>
    ''' Crea una instancia nueva con un arreglo que contiene el número de temporalidades nulo
    ''' </summary>
    ''' <param name="numTempos"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal numTempos As Integer)
        ' Creates numTempos periods, all inactive.
        ReDim mvarTempo(numTempos)
    End Sub

    ''' <summary>
    ''' Crea una instancia nueva con un arreglo que contiene el número de temporalidades nulo
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' A single slot means Count is 0.
        ReDim mvarTempo(0)
    End Sub

    ''' <summary>
    ''' Elimina las temporalidades almacenadas
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Clear()
        ReDim mvarTempo(0)
    End Sub

    ''' <summary>
    ''' Agrega una temporalidad al arreglo con el valor indicado
    ''' </summary>
    ''' <param name="valor"></param>
    ''' <remarks></remarks>
    Public Sub Add(ByVal valor As Boolean)
        ' Appends at position Count + 1, and every call reallocates the array.
        Dim numAct As Integer = UBound(mvarTempo)
        ReDim Preserve mvarTempo(numAct + 1)
        mvarTempo(numAct + 1) = valor
    End Sub

    ''' <summary>
    ''' Establece el estado de activación de la temporalidad indicada
    ''' </summary>
    ''' <param name="numTemporalidad"></param>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    Public Sub SetValue(ByVal numTemporalidad As Integer, ByVal value As Boolean)
        ' Index 0 is rejected, which keeps slot 0 False.
        If numTemporalidad < 1 Or numTemporalidad > UBound(mvarTempo) Then Throw New IndexOutOfRangeException("No existe la temporalidad solicitada")
        mvarTempo(numTemporalidad) = value
    End Sub

    ''' <summary>
    ''' Obtiene el número de temporalidades almacenadas
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Count() As Integer
        Get
            Return UBound(mvarTempo)
        End Get
    End Property

    ''' <summary>
    ''' Obtiene el número de temporalidades activas almacenadas (con valor True)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property TrueCount() As Integer
        Get
            Dim totT As Integer = 0
            For j As Integer = 1 To Me.Count
                If mvarTempo(j) Then totT += 1
            Next
            Return totT
        End Get
    End Property

    ''' <summary>
    ''' Obtiene el estado de activación de la i-ésima temporalidad
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Public ReadOnly Property Elemento(ByVal index As Integer) As Boolean
        Get
            ' Unlike SetValue, an out-of-range index returns False instead of throwing. Index 0
            ' always reads False.
            If index < 0 Or index > UBound(mvarTempo) Then Return False
            Return mvarTempo(index)
        End Get
    End Property

    ''' <summary>
    ''' Crea una instancia de Temporalidad byVal con n-temporalidades, activando la "actual"
    ''' </summary>
    ''' <param name="n">Número total de temporalidades</param>
    ''' <param name="actual">Número de temporalidad a activar</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function DefaultTemporalidad(ByVal n As Integer, ByVal actual As Integer) As Temporalidad
        ' If actual is outside 1 to n, every period comes out inactive. If n is zero or less,
        ' Count is 0.
        Dim tempos As New Temporalidad
        For i As Integer = 1 To n
            If i = actual Then
                tempos.Add(True)
            Else
                tempos.Add(False)
            End If
        Next
        Return tempos
    End Function

End Class
