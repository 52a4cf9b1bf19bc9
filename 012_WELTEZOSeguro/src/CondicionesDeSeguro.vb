''' <summary>
''' Clase que recoge las condiciones de seguro de un riesgo (Limite, asegurable, deducibles, etc)
''' </summary>
<CLSCompliant(True)> _
Public Class CondicionesDeSeguro

    Friend mvarAsegurable As Double = 0
    Friend mvarLimite As Double = 0
    Friend mvarDeducible As Double = 0
    Friend mvarRetencion As Double = 0
    Friend mvarCoaseguro As Double = 0
    Friend mvarPerteneceLUC As Boolean = False

    ''' <summary>
    ''' Copies all six fields, as the copy constructor does. A new field must be added to both.
    ''' </summary>
    Public Sub IgualaCon(ByVal newSeguro As CondicionesDeSeguro)
        mvarAsegurable = newSeguro.mvarAsegurable
        mvarLimite = newSeguro.mvarLimite
        mvarDeducible = newSeguro.mvarDeducible
        mvarRetencion = newSeguro.mvarRetencion
        mvarCoaseguro = newSeguro.mvarCoaseguro
        mvarPerteneceLUC = newSeguro.mvarPerteneceLUC
    End Sub

    ''' <summary>
    ''' Cómprueba que las condiciones fijadas para la clase sean cohrenetes dependiendo del tipo de contrato
    ''' </summary>
    ''' <returns>Colección de avisos de incoherencias</returns>
    ''' <remarks>Durante el proceso, si se detecta alguna incoherencia, se guarda el aviso en la colección retornada. Si el límite excede el valor asegurable, se fija al valor asegurable.</remarks>
    Public Function ValidaCoherencia() As ArrayList
        ' An empty list means no inconsistency was found. Each failed check adds one message, in
        ' order.
        ValidaCoherencia = New ArrayList()

        ' The LUC branch checks only the insurable value and retention. Limit, deductible and
        ' coinsurance are neither checked nor capped.
        If PerteneceLUC Then

            If mvarAsegurable < 0 Then ValidaCoherencia.Add(My.Resources.Idioma.ValorAsegurableMenorQueCero)
            If mvarRetencion < 0 Then ValidaCoherencia.Add(My.Resources.Idioma.RetencionMenorQueCero)
            If mvarRetencion > 100 Then ValidaCoherencia.Add(My.Resources.Idioma.RetencionMayorQue100)

        Else
            If mvarAsegurable < 0 Then ValidaCoherencia.Add(My.Resources.Idioma.ValorAsegurableMenorQueCero)
            ' This is the only check that changes state. It runs before the checks at 47 and 48,
            ' so they see the capped limit. The cap adds no warning to the list.
            If mvarLimite > mvarAsegurable Then mvarLimite = mvarAsegurable
            If mvarAsegurable > 0 Then
                If mvarLimite <= 0 Then ValidaCoherencia.Add(My.Resources.Idioma.LimiteMenorIgualCero)
                ' The deductible is a percentage of the insurable value, so the limit is turned
                ' into the same unit first. Limit 800 of 1000 is 80, so a deductible of 90 warns.
                ' This runs only when the insurable value is positive, which keeps the division
                ' away from zero.
                If mvarDeducible > (mvarLimite / mvarAsegurable * 100) Then ValidaCoherencia.Add(My.Resources.Idioma.DeducibleMayorQueLimite)
            End If
            If mvarRetencion < 0 Then ValidaCoherencia.Add(My.Resources.Idioma.RetencionMenorQueCero)
            If mvarRetencion > 100 Then ValidaCoherencia.Add(My.Resources.Idioma.RetencionMayorQue100)
            If mvarCoaseguro < 0 Then ValidaCoherencia.Add(My.Resources.Idioma.CoaseguroMenorQueCero)
            If mvarCoaseguro > 100 Then ValidaCoherencia.Add(My.Resources.Idioma.CoaseguroMayorQue100)
            If mvarDeducible < 0 Then ValidaCoherencia.Add(My.Resources.Idioma.DeducibleMenorQueCero)
            If mvarDeducible > 100 Then ValidaCoherencia.Add(My.Resources.Idioma.DeducibleMayorQue100)

        End If

    End Function

    ''' <summary>
    ''' Constructor por defecto
    ''' </summary>
    Public Sub New()
        mvarAsegurable = 0
        mvarLimite = 0
        mvarDeducible = 0
        mvarRetencion = 0
        mvarCoaseguro = 0
        mvarPerteneceLUC = False
    End Sub

    ''' <summary>
    ''' Constructor que hace una copia de un objeto CondicionesDeSeguro
    ''' </summary>
    ''' <param name="newSeguro">Objeto CondicionesDeSeguro que se pasa para copiar su contenido</param>
    Public Sub New(ByVal newSeguro As CondicionesDeSeguro)
        mvarAsegurable = newSeguro.mvarAsegurable
        mvarLimite = newSeguro.mvarLimite
        mvarDeducible = newSeguro.mvarDeducible
        mvarRetencion = newSeguro.mvarRetencion
        mvarCoaseguro = newSeguro.mvarCoaseguro
        mvarPerteneceLUC = newSeguro.mvarPerteneceLUC
    End Sub

    ''' <summary>
    ''' Constructor que fija todas las condiciones del seguro al crear el objeto
    ''' </summary>
    ''' <param name="Asegurable">Valor asegurable, sólo usado si el tipo de contrato es Construcción y Montaje</param>
    ''' <param name="Limite">Límite del Contrato</param>
    ''' <param name="Deducible">Deducible del Contrato, si es %</param>
    ''' <param name="Coaseguro">Porcentaje de Coaseguro Aceptado</param>
    ''' <param name="Retencion">Porcentaje de Retención Indemnizatoria del Nominadamente</param>
    ''' <param name="PerteneceLUC">Se fija a true si el Contrato es Líneas Unificadas de Cetificados LUC</param>
    Public Sub New(ByVal Asegurable As Double, ByVal Limite As Double, ByVal Deducible As Double, ByVal Coaseguro As Double, ByVal Retencion As Double, ByVal PerteneceLUC As Boolean)
        mvarAsegurable = Asegurable
        mvarLimite = Limite
        mvarDeducible = Deducible
        mvarCoaseguro = Coaseguro
        mvarRetencion = Retencion
        mvarPerteneceLUC = PerteneceLUC
    End Sub

    Public ReadOnly Property Coaseguro() As Double
        Get
            Return mvarCoaseguro
        End Get
    End Property

    Public ReadOnly Property Retencion() As Double
        Get
            Return mvarRetencion
        End Get
    End Property

    Public ReadOnly Property Asegurable() As Double
        Get
            Return mvarAsegurable
        End Get
    End Property

    Public ReadOnly Property Limite() As Double
        Get
            Return mvarLimite
        End Get
    End Property

    Public ReadOnly Property Deducible() As Double
        Get
            Return mvarDeducible
        End Get
    End Property

    Public Property PerteneceLUC() As Boolean
        Get
            Return mvarPerteneceLUC
        End Get
        Set(ByVal valor As Boolean)
            mvarPerteneceLUC = valor
        End Set
    End Property

    ''' <summary>
    ''' Calcula la parte de Siniestro retenida por el asegurado en Siniestros totales
    ''' </summary>
    Public ReadOnly Property ValorIndemnizableRetencion() As Double
        Get
            ' A zero insurable value yields 0 whatever the other terms are.
            If mvarAsegurable = 0 Then
                Return 0
            Else
                ' Assumes deductible, coinsurance and retention are percentages from 0 to 100.
                ' With insurable 1000, limit 800, deductible 10, coinsurance 20 and retention 50:
                ' (800 - 100) * 0.8 * 0.5 = 280.
                Return (mvarLimite - (mvarAsegurable * mvarDeducible / 100)) * (1 - mvarCoaseguro / 100) * mvarRetencion / 100
            End If

        End Get
    End Property

    ''' <summary>
    ''' Fija la cuantía del Dedudible
    ''' </summary>
    Public Sub SetDeducible(ByVal D As Double)
        ' Setters store values without checking them. Ranges are only reported by
        ' ValidaCoherencia.
        mvarDeducible = D
    End Sub

    ''' <summary>
    ''' Fija el valor Asegurable (sólo se usa si el tipo de contrato es Construcción y Montaje)
    ''' </summary>
    Public Sub SetAsegurable(ByVal A As Double)
        mvarAsegurable = A
    End Sub

    ''' <summary>
    ''' Fija el Límite de este tipo de contrato
    ''' </summary>
    Public Sub SetLimite(ByVal L As Double)
        mvarLimite = L
    End Sub

    ''' <summary>
    ''' Fija el Porcentaje de Retención sobre Nominación
    ''' </summary>
    Public Sub SetRetencion(ByVal R As Double)
        mvarRetencion = R
    End Sub

    ''' <summary>
    ''' Fija el Porcentaje de Coaseguro Aceptado
    ''' </summary>
    ''' <param name="C"></param>
    Public Sub SetCoaseguro(ByVal C As Double)
        mvarCoaseguro = C
    End Sub

End Class
