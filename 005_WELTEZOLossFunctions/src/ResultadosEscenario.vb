' Holds the results of one scenario: its frequency and name, the collective loss accumulated from
' policies, earned and unearned premiums, expected loss per building and frequency-weighted
' expected loss per policy layer. Losses arrive through AgregaPerdidaDePoliza or
' AgregaPerdidaIndividual, premiums through SetEPEdificio and AgregaPrimasPorCapa.
' AjustaIntegrabilidadPerdida can then rescale the retained loss against the total, and
' GuardarBinario and LeeBinario write and read the same field sequence.
Option Strict On
Option Explicit On 

Imports System
Imports System.Collections
Imports System.Math
Imports WELTEZO.Seguro
Imports WELTEZO.LossFunctions.PMLFunctions
Imports WELTEZO.CopiaProfunda
Imports WELTEZO.RandomFunctions

<CLSCompliant(True)> _
Public Class ResultadosEscenario
    Dim mvarPerdida As PerdidaColectivaMultiple = New PerdidaColectivaMultiple()
    Dim mvarFrecuencia As Double = 0.0#
    Dim mvarNombre As String = ""

    Friend mvarPrimaDevengada As PrimaMultiple = New PrimaMultiple
    Friend mvarPrimaNoDevengada As PrimaMultiple = New PrimaMultiple
    'Esperanza de la perdida por edificio
    Dim mvarEPEdificio() As PrimaMultiple
    'Primas por cada capa
    Dim mvarPrimasPorCapa As New Hashtable

    ''' <summary>
    ''' The building array is sized numEdificios + 1 and used from index 1, so index 0 stays an
    ''' all-zero premium.
    ''' </summary>
    Public Sub New(ByVal newFrec As Double, ByVal newName As String, ByVal numEdificios As Integer)
        mvarFrecuencia = newFrec
        mvarNombre = newName
        mvarPerdida = New PerdidaColectivaMultiple()
        ReDim mvarEPEdificio(numEdificios)
        Dim i As Integer
        For i = 1 To numEdificios
            mvarEPEdificio(i) = New PrimaMultiple()
        Next i
        mvarPrimaDevengada = New PrimaMultiple()
        mvarPrimaNoDevengada = New PrimaMultiple()
    End Sub

    Public Sub New(ByVal numEdificios As Integer)
        mvarFrecuencia = 0.0#
        mvarNombre = ""
        mvarPerdida = New PerdidaColectivaMultiple()
        ReDim mvarEPEdificio(numEdificios)
        Dim i As Integer
        For i = 1 To numEdificios
            mvarEPEdificio(i) = New PrimaMultiple()
        Next i
        mvarPrimaDevengada = New PrimaMultiple()
        mvarPrimaNoDevengada = New PrimaMultiple()
    End Sub
    ''' <summary>
    ''' Elimina el arreglo de primas por edificio. Se usa cuando almacenar estos datos
    ''' es demasiado caro.
    ''' </summary>
    Public Sub EliminarEPEdificio()
        ' Leaves an empty array whose UBound is -1, so NumEdificios then reports -1;
        ' GuardarBinario writes -1 and LeeBinario rebuilds the same empty array, since loops from
        ' 1 to -1 run no times.
        ReDim mvarEPEdificio(-1)
    End Sub

    ''' <summary>
    ''' The field order here must match LeeBinario: building count, loss, frequency, name, earned
    ''' and unearned premiums, then one PrimaMultiple per building.
    ''' </summary>
    Public Sub GuardarBinario(ByVal bw As System.IO.BinaryWriter)
        bw.Write(NumEdificios())
        mvarPerdida.GuardarBinario(bw)
        bw.Write(mvarFrecuencia)
        bw.Write(mvarNombre)
        mvarPrimaDevengada.GuardarBinario(bw)
        mvarPrimaNoDevengada.GuardarBinario(bw)
        Dim i As Integer
        For i = 1 To NumEdificios()
            mvarEPEdificio(i).GuardarBinario(bw)
        Next i
    End Sub

    Public Shared Function LeeBinario(ByVal br As System.IO.BinaryReader) As ResultadosEscenario
        Dim i As Integer
        Dim n As Integer

        n = br.ReadInt32()
        Dim re As New ResultadosEscenario(n)

        re.mvarPerdida = PerdidaColectivaMultiple.LeerBinario(br)
        re.mvarFrecuencia = br.ReadDouble()
        re.mvarNombre = br.ReadString()
        re.mvarPrimaDevengada = PrimaMultiple.LeerBinario(br)
        re.mvarPrimaNoDevengada = PrimaMultiple.LeerBinario(br)
        For i = 1 To n
            re.mvarEPEdificio(i) = PrimaMultiple.LeerBinario(br)
        Next i
        Return re
    End Function

    ''' <summary>
    ''' Devuelve la contribución del escenario a la prima (esperanza por frecuencia).
    ''' </summary>
    Public ReadOnly Property ContribucionAPrima() As PrimaMultiple
        Get
            ' Example: a total expectation of 1000 with frequency 0.02 contributes 20.
            Dim tot As Double = mvarPerdida.Total.Esperanza * mvarFrecuencia
            Dim ret As Double = mvarPerdida.Retenida.Esperanza * mvarFrecuencia
            Dim hum As Double = mvarPerdida.Humana.Esperanza * mvarFrecuencia
            Return New PrimaMultiple(tot, ret, hum)
        End Get
    End Property

    Default Public ReadOnly Property EPEdificio(ByVal index As Integer) As PrimaMultiple
        Get
            EPEdificio = mvarEPEdificio(index)
        End Get
    End Property

    Public ReadOnly Property NumEdificios() As Integer
        Get
            If mvarEPEdificio Is Nothing Then
                Return 0
            Else
                Return UBound(mvarEPEdificio)
            End If
        End Get
    End Property


    Public ReadOnly Property Perdida() As PerdidaColectivaMultiple
        Get
            Perdida = mvarPerdida
        End Get
    End Property

    Public ReadOnly Property Frecuencia() As Double
        Get
            Frecuencia = mvarFrecuencia
        End Get
    End Property

    Public ReadOnly Property Nombre() As String
        Get
            Nombre = mvarNombre
        End Get
    End Property

    Public ReadOnly Property PrimasPorCapa() As Hashtable
        Get
            PrimasPorCapa = mvarPrimasPorCapa
        End Get
    End Property


    '-------------------------------------------------------------------'
    'Set's de propiedades (métodos)
    '-------------------------------------------------------------------'
    Public Sub SetEPEdificio(ByVal index As Integer, ByVal EP As PrimaMultiple, _
                              ByVal facDev As Double, ByVal facNoDev As Double)
        ' The building entry is overwritten in place, while its expected loss times the scenario
        ' frequency is added to earned and unearned premiums through facDev and facNoDev. Example:
        ' EP total 500, frequency 0.01, facDev 0.75 and facNoDev 0.25 add 3.75 and 1.25. Setting
        ' the same building twice counts it twice in the premiums.
        mvarEPEdificio(index).IgualaCon(EP)
        Dim factMulF = EP * Me.Frecuencia
        mvarPrimaDevengada += factMulF * facDev
        mvarPrimaNoDevengada += factMulF * facNoDev
    End Sub

    Public Sub AgregaPerdidaDePoliza(ByVal newloss As PerdidaColectivaMultiple)
        Perdida.AgregaColectivaMultiple(newloss)
    End Sub

    Public Sub AgregaPerdidaIndividual(ByVal newloss As PerdidaIndividualMultiple)
        Perdida.AgregaIndividualMultiple(newloss)
    End Sub

    ''' <summary>
    ''' The stored array is updated in place through its reference in the hashtable. The first call
    ''' for a key fixes its length from EspCapas, and later calls for that key read EspCapas over
    ''' that stored length, from index 1.
    ''' </summary>
    Public Sub AgregaPrimasPorCapa(ByVal clavePoliza As String, ByVal EspCapas() As Double, ByVal frec As Double)
        If mvarPrimasPorCapa.ContainsKey(clavePoliza) Then 'Ya existe la póliza
            Dim v() As Double
            v = DirectCast(mvarPrimasPorCapa(clavePoliza), Double())
            Dim i As Integer
            For i = 1 To UBound(v)
                v(i) += EspCapas(i) * frec
            Next i
        Else 'No existe
            Dim i As Integer
            Dim v(UBound(EspCapas)) As Double
            For i = 1 To UBound(v)
                v(i) += EspCapas(i) * frec
            Next i
            mvarPrimasPorCapa.Add(clavePoliza, v)
        End If
    End Sub

    ''' <summary>
    ''' Ajusta los coeficientes de variación de tal forma que las distribuciones sean integrables.
    ''' Si es mayor el cv de la retenida que el de la total, disminuye el cv; en caso contrario,
    ''' lo sube hasta que se tenga la integrabilidad. Se evalúan las probabilidades de excedencia
    ''' en veinte puntos del intervalo [0, min(0.99 ValorExpuesto, Esperanza + 5 Sigma)] para la
    ''' distribución retenida y la total y, si difieren, se sube o baja el cv y se repite el proceso.
    ''' </summary>
    ''' <param name="rho">Grado de correlación de la incertidumbre</param>
    Public Function AjustaIntegrabilidadPerdida(ByVal rho As Double) As String
        ' Nothing is adjusted when either expectation is not positive; the empty string is the
        ' no-message result.
        If Perdida.Total.Esperanza <= 0.0# Then
            Return ""
        End If
        If Perdida.Retenida.Esperanza <= 0.0# Then
            Return ""
        End If

        ' Relative gap between total and retained expectations. Example: total 100 and retained
        ' 99.5 give 0.005, below 1%, so the retained component simply becomes a copy of the total.
        Dim Dr As Double = (Perdida.Total.Esperanza - Perdida.Retenida.Esperanza) / (Perdida.Total.Esperanza + 1.0E-30)

        If Dr < 0.01 Then
            mvarPerdida.mvarRetenida.IgualaCon(mvarPerdida.mvarTotal)
            Return ""
        End If

        Dim cv As Double
        Dim pInd As PerdidaIndividual, pIndJuv As PerdidaIndividual
        pInd = Perdida.Total.ConvierteEnIndividual(rho)
        pIndJuv = Perdida.Retenida.ConvierteEnIndividual(rho)

        ' Each adjustment moves the retained sigma by 1%: up by 1.01 when its coefficient of
        ' variation is below the total's, down by 0.99 otherwise. Over the 20 allowed adjustments
        ' that compounds to about 1.22 or 0.82.
        If pIndJuv.CoeficienteDeVariacion < pInd.CoeficienteDeVariacion Then
            cv = 1.01
        Else
            cv = 0.99
        End If

        'Define los intervalos
        Dim minimo As Double 'mínimo
        Dim maximo As Double 'máximo
        Dim a As Double, b As Double
        minimo = 0.0#
        b = 0.99 * Perdida.Retenida.Expuesto
        a = Perdida.Retenida.Esperanza + 5 * Perdida.Retenida.Sigma(rho)
        ' The grid ends at the smaller of 99% of retained exposure and the retained expectation
        ' plus five sigmas, both taken before any adjustment.
        maximo = Min(b, a)

        'Número de intervalos (de trabajo) para disminuír el coeficiente de variación
        Dim inter As Integer = 20
        ' Twenty points including both ends, so delta is the range divided by 19.
        Dim delta As Double = (maximo - minimo) / (inter - 1)
        Dim ValTotal(inter) As Double
        Dim i As Integer
        Dim val As Double
        For i = 1 To inter
            val = minimo + (i - 1) * delta
            ' Total exceedance probabilities are computed once and rounded to 10 decimals; only
            ' the retained side is recomputed inside the loop.
            ValTotal(i) = Round(pInd.ProbExcedencia(val), 10)
        Next i

        Dim veces As Integer
        Dim a1 As Integer
        Dim integro As Boolean

        Dim nVeces As Integer = 20
        veces = 0
        a1 = 0
        integro = True
        Do 'Disminuye la desviación estándar
            veces += 1
            integro = True
            Dim ValJuv(inter) As Double
            Dim ind As Integer
            ' Points are checked from the highest loss down. The first point where the retained
            ' exceedance probability tops the total's by more than 0.004 triggers one rescaling
            ' and a fresh pass.
            For ind = inter To 1 Step -1
                Dim err As Double
                a1 = ind
                val = minimo + (ind - 1) * delta
                ValJuv(ind) = Round(pIndJuv.ProbExcedencia(val), 10)
                err = ValTotal(ind) - ValJuv(ind)
                If err < -0.004 Then 'no integro, debe ajustarse la desviación estándar
                    mvarPerdida.mvarRetenida.EscalaSigmaPorFactor(cv)
                    pIndJuv = mvarPerdida.mvarRetenida.ConvierteEnIndividual(rho)
                    integro = False
                    Exit For
                End If
            Next ind
            ' Another pass runs only after a failed one and while fewer than 20 passes have run; a
            ' failure on the last pass still rescales before reporting.
            If Not integro And veces < nVeces Then
            Else
                Exit Do
            End If
        Loop
        ' a1 holds the grid index of the point that failed on the last pass.
        If Not integro Then
            Return "Se excedió el número de iteraciones en AjustaIntegrabilidad, con I=" & a1
        End If
        Return ""
    End Function

End Class
