Option Strict On
Option Explicit On
Imports System.ComponentModel
Imports WELTEZO.Seguro

''' <summary>
''' Esta clase archiva resumenes de los escenarios de cada amenaza (evento o grupo de eventos .
''' </summary>
<Serializable(), CLSCompliant(True)> Public Class ResultadosEscenarioParciales
    ' Datos de la amenaza
    Private mvarPerdida As New PerdidaColectivaMultiple
    Private mvarFrecuencia As Double = 0.0
    Private mvarNombre As String = ""
    Private mvarNumTempo As Integer = 0
    Private mvarNumEscenario As Integer = 0

    ''' <summary>
    ''' Loss is applied through IgualaCon to the instance this object creates, instead of
    ''' keeping the caller's reference. Tempo is stored as given and nothing here uses it.
    ''' </summary>
    Public Sub New(ByVal perdida As PerdidaColectivaMultiple, ByVal frec As Double, _
                   ByVal nombre As String, ByVal numEscenario As Integer, ByVal numTempo As Integer)
        mvarFrecuencia = frec
        mvarNombre = nombre
        mvarPerdida.IgualaCon(perdida)
        mvarNumTempo = numTempo
        mvarNumEscenario = numEscenario
    End Sub

    Public ReadOnly Property Perdida() As PerdidaColectivaMultiple
        Get
            Return Me.mvarPerdida
        End Get
    End Property

    Public ReadOnly Property Frecuencia() As Double
        Get
            Return Me.mvarFrecuencia
        End Get
    End Property

    Public ReadOnly Property Nombre() As String
        Get
            Return Me.mvarNombre
        End Get
    End Property

    Public ReadOnly Property Tempo() As Integer
        Get
            Return mvarNumTempo
        End Get
    End Property

    Public ReadOnly Property Escenario() As Integer
        Get
            Return mvarNumEscenario
        End Get
    End Property

End Class

''' <summary>
''' Comparador para ordenar escenarios
''' </summary>
Public Class ComparadorEscenariosParciales
    Implements IComparer

    Private mvarCriterio As Criterio 'como se va a escoger
    Private mvarClase As ClaseDePerdida 'Tipo de perdida


    Public Sub New(ByVal crit As Criterio, ByVal clase As ClaseDePerdida)
        mvarCriterio = crit
        mvarClase = clase
    End Sub

    ''' <summary>
    ''' Orders from largest to smallest, so a larger value returns -1. If either value is NaN no
    ''' branch matches and the function returns the default 0, so the pair counts as a tie.
    ''' </summary>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer _
        Implements System.Collections.IComparer.Compare

        Dim Esc1, Esc2 As ResultadosEscenarioParciales
        Dim E1, E2, diff As Double

        Esc1 = DirectCast(x, ResultadosEscenarioParciales)
        Esc2 = DirectCast(y, ResultadosEscenarioParciales)

        E1 = Esc1.Perdida(mvarClase).Esperanza
        E2 = Esc2.Perdida(mvarClase).Esperanza

        ' With MayorPerdidaFrecuencia each expected loss is weighted by its frequency. For
        ' example, expected loss 100 at frequency 0.02 ranks as 2. Any other criterion ranks
        ' by expected loss alone.
        If mvarCriterio = Criterio.MayorPerdidaFrecuencia Then
            E1 *= Esc1.Frecuencia
            E2 *= Esc2.Frecuencia
        End If

        diff = E1 - E2
        If diff < 0 Then
            Return 1
        ElseIf diff = 0 Then
            Return 0
        ElseIf diff > 0 Then
            Return -1
        End If

    End Function

End Class

''' <summary>
''' Esta clase archiva resumenes de los escenarios de cada amenaza (evento o grupo de eventos .
''' </summary>
<Serializable(), CLSCompliant(True)> Public Class ResultadosAmenaza

    ' Datos de la amenaza
    Private mvarActiva As Boolean = True
    Private mvarPrima As PrimaMultiple
    Private mvarPrimaDevengada As PrimaMultiple
    Private mvarPrimaNoDevengada As PrimaMultiple
    Private mvarMaxExpuesto As PrimaMultiple
    Private mvarEPMax As Double
    Private mvarEscPmax As Integer
    Private mvarPerdida() As PerdidaColectivaMultiple
    Private mvarFrecuencia() As Double
    Private mvarNombre() As String
    Private mvarPrimaEdificio() As PrimaMultiple

    ' Perdida por capas
    Private mvarPrimasPorCapa As New Collections.Hashtable


    ''' <summary>
    ''' Arrays are 1-based. Slot 0 is allocated but never filled, so NumEscenarios and
    ''' NumEdificios equal the counts passed here. Zero counts leave only the unused slot.
    ''' </summary>
    Public Sub New(ByVal newNumEscenarios As Integer, ByVal numEdificios As Integer)

        ' Datos de la amenaza
        mvarPrima.Clear()
        mvarPrimaDevengada.Clear()
        mvarPrimaNoDevengada.Clear()
        ReDim mvarPerdida(newNumEscenarios)
        ReDim mvarFrecuencia(newNumEscenarios)
        ReDim mvarNombre(newNumEscenarios)
        For i As Integer = 1 To newNumEscenarios
            mvarPerdida(i) = New PerdidaColectivaMultiple()
            mvarFrecuencia(i) = 0.0
            mvarNombre(i) = ""
        Next
        ReDim mvarPrimaEdificio(numEdificios)
        For i As Integer = 1 To numEdificios
            mvarPrimaEdificio(i) = Nothing
        Next
        mvarEscPmax = 0
        ' Starts far below any real contribution, so the first added scenario always becomes
        ' the critical one, even with a zero or negative value. Scenario 0 means none has been
        ' added yet.
        mvarEPMax = -1.0E+20

    End Sub

    Public Function SuperClon() As ResultadosAmenaza
        Return CopiaProfunda.CopiaProfunda.SuperClon(Me)
    End Function

    Public ReadOnly Property PrimasPorCapa() As Collections.Hashtable
        Get
            Return mvarPrimasPorCapa
        End Get
    End Property

    Public ReadOnly Property MaximoValorExpuesto() As PrimaMultiple
        Get
            Return Me.mvarMaxExpuesto
        End Get
    End Property

    ''' <summary>
    ''' Maxima contribucion a la prima por escenario
    ''' </summary>
    Public ReadOnly Property ContribucionMaximaPrima() As Double
        Get
            Return mvarEPMax
        End Get
    End Property

    ''' <summary>
    ''' Numero de escanario con la maxima contribucion a la prima
    ''' </summary>
    Public ReadOnly Property NumEscenarioCrítico() As Integer
        Get
            Return mvarEscPmax
        End Get
    End Property

    ''' <summary>
    ''' Devuelve la prima de un edificio con su sumaA.
    ''' </summary>
    Default Public ReadOnly Property PrimaEdificio(ByVal index As Integer) As PrimaMultiple
        Get
            Return mvarPrimaEdificio(index)
        End Get
    End Property

    Public ReadOnly Property Prima() As PrimaMultiple
        Get
            Return mvarPrima
        End Get
    End Property

    Public ReadOnly Property PrimaNoDevengada() As PrimaMultiple
        Get
            Return mvarPrimaNoDevengada
        End Get
    End Property

    Public ReadOnly Property PrimaDevengada() As PrimaMultiple
        Get
            Return mvarPrimaDevengada
        End Get
    End Property

    Public ReadOnly Property Perdida(ByVal numEscenario As Integer) As PerdidaColectivaMultiple
        Get
            Return Me.mvarPerdida(numEscenario)
        End Get
    End Property

    Public Property Activa() As Boolean
        Get
            Return mvarActiva
        End Get
        Set(ByVal value As Boolean)
            mvarActiva = value
        End Set
    End Property

    Public ReadOnly Property Frecuencia(ByVal index As Integer) As Double
        Get
            Return Me.mvarFrecuencia(index)
        End Get
    End Property

    Public ReadOnly Property NombreEscenario(ByVal numEscenario As Integer) As String
        Get
            Return mvarNombre(numEscenario)
        End Get
    End Property

    Public ReadOnly Property NumEscenarios() As Integer
        Get
            If mvarPerdida Is Nothing Then Return 0
            ' The unused slot 0 makes UBound equal to the number of scenarios.
            Return UBound(Me.mvarPerdida)
        End Get
    End Property

    Public ReadOnly Property NumEdificios() As Integer
        Get
            If mvarPrimaEdificio Is Nothing Then Return 0
            Return UBound(mvarPrimaEdificio)
        End Get
    End Property

    ''' <summary>
    ''' Agrega un Escenario al conjunto de resultados parciales
    ''' </summary>
    ''' <param name="index">Número de escenario que se está agregando</param>
    ''' <param name="newEsc">Argumento que contendrá los datos del escenario que se desea agregar</param>
    Public Sub AgregaEscenario(ByVal index As Integer, ByRef newEsc As ResultadosEscenario)

        Dim PrimaJ As Double
        Dim primaCapaJ As System.Collections.DictionaryEntry
        Dim primaCapaAcumulada() As Double
        Dim primaCapaEscenario() As Double


        ' Perdida
        Me.mvarPrima += newEsc.ContribucionAPrima
        Me.mvarPrimaDevengada += newEsc.mvarPrimaDevengada
        Me.mvarPrimaNoDevengada += newEsc.mvarPrimaNoDevengada
        ' Each maximum is tracked on its own, so the total, retained and human maxima may come
        ' from different scenarios.
        If newEsc.Perdida.Total.Expuesto > mvarMaxExpuesto.Total Then mvarMaxExpuesto.mvarTotal = newEsc.Perdida.Total.Expuesto
        If newEsc.Perdida.Retenida.Expuesto > mvarMaxExpuesto.Retenida Then mvarMaxExpuesto.mvarRetenida = newEsc.Perdida.Retenida.Expuesto
        If newEsc.Perdida.Humana.Expuesto > mvarMaxExpuesto.Humana Then mvarMaxExpuesto.mvarHumana = newEsc.Perdida.mvarHumana.Expuesto
        ' index must lie between 1 and NumEscenarios. Loss slots were created in the
        ' constructor, so IgualaCon fills an existing object.
        mvarPerdida(index).IgualaCon(newEsc.Perdida)

        mvarFrecuencia(index) = newEsc.Frecuencia
        mvarNombre(index) = newEsc.Nombre


        ' Maxima prima de un escenario.
        PrimaJ = newEsc.Perdida.mvarTotal.mvarSumaEP * newEsc.Frecuencia
        ' Contribution is the expected total loss times frequency. For example, SumaEP 5000 at
        ' frequency 0.01 gives 50. Strict greater-than keeps the first scenario on ties.
        If PrimaJ > mvarEPMax Then
            mvarEPMax = PrimaJ
            mvarEscPmax = index
        End If


        ' Edificios
        For edif As Integer = 1 To newEsc.NumEdificios
            ' newEsc must not have more buildings than this object. This loop must run before
            ' EliminarEPEdificio at the end, which cancels the building premiums of newEsc.
            Me.mvarPrimaEdificio(edif) += newEsc.EPEdificio(edif) * newEsc.Frecuencia
        Next

        ' PRIMAS POR CAPAS
        ' --------------------
        ' forma los items para el propio tipo
        For Each primaCapaJ In newEsc.PrimasPorCapa
            ' Si el tipo de capa existe.
            If mvarPrimasPorCapa.ContainsKey(primaCapaJ.Key) Then
                ' Both arrays are 1-based. The scenario array must be at least as long as the
                ' accumulated one.
                primaCapaAcumulada = CType(mvarPrimasPorCapa.Item(primaCapaJ.Key), Double())
                primaCapaEscenario = CType(primaCapaJ.Value, Double())
                For i As Integer = 1 To UBound(primaCapaAcumulada)
                    primaCapaAcumulada(i) += primaCapaEscenario(i)
                Next
            Else
                ' The first array seen for a layer type is stored by reference, so later
                ' scenarios are summed into that same array.
                Me.mvarPrimasPorCapa.Add(primaCapaJ.Key, primaCapaJ.Value)
            End If
        Next

        '---- Cancelo la Prima por edificio
        newEsc.EliminarEPEdificio()

    End Sub

    ''' <summary>
    ''' Elimina las Primas por edificio
    ''' </summary>
    Public Sub EliminaPrimasPorEdificio()
        ' Leaves only slot 0, so NumEdificios becomes 0 and saves write no building premiums.
        ' Adding a scenario that has buildings then fails on the index.
        Me.mvarPrimaEdificio = New PrimaMultiple(0) {}
    End Sub

    ''' <summary>
    ''' Devuelve los NumMayores escenarios mas destacados de la perdida tipo Tipo (Total o Retenida)
    ''' en NumTempo (Retorno).
    ''' </summary>
    ''' <param name="Tipo">Tipo de perdida (Total o Retenida a considerar</param>
    ''' <param name="NumMayores">Número de escenarios mayores que se solicitan</param>
    ''' <param name="NumTempo">Número de década que se considerara (a los efectos del ranking) como horizonte de diseño.</param>
    ''' <param name="MiCriterio"></param>
    ''' <returns>Arreglo sin indexar con las referencias a los NumMayores escenarios ordenados de MAYOR a MENOR</returns>
    Public Function GetMayoresEscenarios(ByVal Tipo As ClaseDePerdida, ByVal NumMayores As Integer, ByVal NumTempo As Integer, ByVal MiCriterio As Criterio) As ArrayList
        'Herramientas para ordenar los escenarios por valores esperado de perdida
        Dim MiComparador As ComparadorEscenariosParciales
        Dim CantidadEsc, i As Integer
        Dim misEsc As ArrayList
        Dim NuevoEsc As ResultadosEscenarioParciales


        ' An inactive hazard returns Nothing, not an empty list, so callers must check for it.
        If Not Me.Activa Then Return Nothing

        misEsc = New ArrayList
        CantidadEsc = Me.NumEscenarios
        For i = 1 To CantidadEsc
            ' NumTempo is only stored on each item and the ranking ignores it.
            NuevoEsc = New ResultadosEscenarioParciales(Me.mvarPerdida(i), Me.mvarFrecuencia(i), Me.mvarNombre(i), i, NumTempo)
            misEsc.Add(NuevoEsc)
        Next
        MiComparador = New ComparadorEscenariosParciales(MiCriterio, Tipo)
        ' ArrayList.Sort is not stable, so scenarios with equal values may come out in any
        ' order.
        misEsc.Sort(MiComparador)
        ' A NumMayores above the count returns all scenarios. A negative value makes GetRange
        ' throw.
        Return misEsc.GetRange(0, System.Math.Min(NumMayores, misEsc.Count))

    End Function


    ''' <summary>
    ''' Guarda en el archivo indicado por el nombre los elementos del escenario.
    ''' </summary>
    ''' <param name="bw">Objeto que contiene la información del archivo binario.</param>
    Public Sub GuardarDatos(ByRef bw As System.IO.BinaryWriter)

        Dim i As Integer

        ' The write order here must match CargarDatos field by field. The counts go first
        ' because loading needs them to size the arrays.
        Try
            '1) Guarda datos de la amenaza y de la perdida
            bw.Write(Me.NumEscenarios)
            bw.Write(Me.NumEdificios)
            bw.Write(mvarActiva)
            Me.mvarPrima.GuardarBinario(bw)
            Me.mvarPrimaDevengada.GuardarBinario(bw)
            Me.mvarPrimaNoDevengada.GuardarBinario(bw)
            Me.mvarMaxExpuesto.GuardarBinario(bw)
            bw.Write(mvarEPMax)
            bw.Write(mvarEscPmax)

            '2) Guarda los escenarios de perdida
            For i = 1 To Me.NumEscenarios
                Me.mvarPerdida(i).GuardarBinario(bw)
                bw.Write(Me.mvarFrecuencia(i))
                bw.Write(Me.mvarNombre(i))
            Next

            '3) Guarda la prima de los edificios de cada escenario
            For i = 1 To Me.NumEdificios
                Me.mvarPrimaEdificio(i).GuardarBinario(bw)
            Next

        Catch ex As Exception
            ' Any failure is rethrown as a Win32Exception that carries only the original
            ' message with a prefix.
            Throw New Win32Exception("(SaveData) " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Carga los elementos del escenario a partir de la información contenida en el archivo indicado por el nombre.
    ''' </summary>
    ''' <param name="br">Objeto que contiene la información del archivo binario.</param>
    Public Shared Function CargarDatos(ByRef br As System.IO.BinaryReader) As ResultadosAmenaza

        Dim i As Integer
        Dim NewEscAmenaza As ResultadosAmenaza

        ' Counts are read outside the Try, so a stream that ends here raises its own exception
        ' unwrapped.
        Dim NumEscenarios As Integer = br.ReadInt32
        Dim NumEdificios As Integer = br.ReadInt32
        Try
            '1) Carga datos de la amenaza y de la perdida
            NewEscAmenaza = New ResultadosAmenaza(NumEscenarios, NumEdificios)
            NewEscAmenaza.mvarActiva = br.ReadBoolean
            NewEscAmenaza.mvarPrima = PrimaMultiple.LeerBinario(br)
            NewEscAmenaza.mvarPrimaDevengada = PrimaMultiple.LeerBinario(br)
            NewEscAmenaza.mvarPrimaNoDevengada = PrimaMultiple.LeerBinario(br)
            NewEscAmenaza.mvarMaxExpuesto = PrimaMultiple.LeerBinario(br)
            NewEscAmenaza.mvarEPMax = br.ReadDouble
            NewEscAmenaza.mvarEscPmax = br.ReadInt32

            '2) Carga los escenarios de perdida
            For i = 1 To NumEscenarios
                NewEscAmenaza.mvarPerdida(i) = PerdidaColectivaMultiple.LeerBinario(br)
                NewEscAmenaza.mvarFrecuencia(i) = br.ReadDouble
                NewEscAmenaza.mvarNombre(i) = br.ReadString
            Next

            '3) carga la prima por edificio en cada escenario.
            For i = 1 To NumEdificios
                NewEscAmenaza.mvarPrimaEdificio(i) = PrimaMultiple.LeerBinario(br)
            Next


        Catch ex As Exception
            Throw New Win32Exception("(LoadData) " + ex.Message)

        End Try

        Return NewEscAmenaza

    End Function

End Class
