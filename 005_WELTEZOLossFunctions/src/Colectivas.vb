' Aggregates per-item loss moments into collective losses, keeps them per loss class, and turns
' scenario results into annual exceedance rates and the losses that reach a target rate.
' PerdidaColectiva keeps running sums of expectation, standard deviation, variance and exposure,
' plus products of P0 and P1. Through a correlation rho it collapses them into a single
' distribution. PerdidaColectivaMultiple mirrors those operations on three components, Total,
' Retenida and Humana, in that order, which is also their order in the binary form. PrimaMultiple
' carries one plain number per component, and the module searches for the loss whose summed
' scenario exceedance rate equals a target.
Option Strict On
Option Explicit On

#Region "Perdida Colectiva"

Imports System
Imports System.Math
Imports WELTEZO.Seguro

''' <summary>
''' Sums are additive over items and P0, P1 are multiplicative, so an empty object holds 0 in each
''' sum and 1 in both products; the parameterless constructor, Clear and Nula all produce that
''' state.
''' </summary>
<Serializable()> _
<CLSCompliant(True)> _
Public Class PerdidaColectiva

    ''' <summary>
    ''' These fields are Friend so the other types in this file can combine and compare the raw sums
    ''' directly instead of going through the properties.
    ''' </summary>
    Friend mvarSumaEP As Double
    Friend mvarSumaSigma As Double
    Friend mvarSumaVar As Double
    Friend mvarSumaExp As Double
    Friend mvarPP0 As Double
    Friend mvarPP1 As Double

    Public Sub New(ByVal newSumaE As Double, ByVal newSumaSigma As Double, ByVal newSumaVar As Double, _
        ByVal newSumaExp As Double, ByVal newP0 As Double, ByVal newP1 As Double)
        mvarSumaEP = newSumaE
        mvarSumaSigma = newSumaSigma
        mvarSumaVar = newSumaVar
        mvarSumaExp = newSumaExp
        mvarPP0 = newP0
        mvarPP1 = newP1
    End Sub

    Public Sub New()
        mvarSumaEP = 0.0#
        mvarSumaSigma = 0.0#
        mvarSumaVar = 0.0#
        mvarSumaExp = 0.0#
        mvarPP0 = 1.0#
        mvarPP1 = 1.0#
    End Sub

    Public ReadOnly Property SumaSigma() As Double
        Get
            Return mvarSumaSigma
        End Get
    End Property

    Public ReadOnly Property SumaVar() As Double
        Get
            Return mvarSumaVar
        End Get
    End Property

    ''' <summary>
    ''' Blends two limits of the combined standard deviation: rho 0 gives the root of the summed
    ''' variances (independent items), rho 1 gives the plain sum of sigmas (fully correlated items).
    ''' For two items with sigmas 3 and 4, SumaVar is 25 and SumaSigma 7, so rho 0 gives 5, rho 1
    ''' gives 7 and rho 0.5 gives sqrt(12.5 + 24.5), about 6.08.
    ''' </summary>
    Default Public ReadOnly Property Sigma(ByVal rho As Double) As Double
        Get
            Return Sqrt((1.0# - rho) * mvarSumaVar + rho * mvarSumaSigma ^ 2)
        End Get
    End Property

    Public ReadOnly Property Esperanza() As Double
        Get
            Return mvarSumaEP
        End Get
    End Property

    Public ReadOnly Property Expuesto() As Double
        Get
            Return mvarSumaExp
        End Get
    End Property

    Public ReadOnly Property P0() As Double
        Get
            Return mvarPP0
        End Get
    End Property

    Public ReadOnly Property P1() As Double
        Get
            Return mvarPP1
        End Get
    End Property

    ''' <summary>
    ''' Writes six doubles in a fixed order that LeerBinario reads back one for one, so the two
    ''' methods must change together.
    ''' </summary>
    Public Sub GuardaBinario(ByVal bw As System.IO.BinaryWriter)
        bw.Write(mvarSumaEP)
        bw.Write(mvarSumaSigma)
        bw.Write(mvarSumaVar)
        bw.Write(mvarSumaExp)
        bw.Write(mvarPP0)
        bw.Write(mvarPP1)
    End Sub

    Public Sub LeerBinario(ByVal br As System.IO.BinaryReader)
        mvarSumaEP = br.ReadDouble()
        mvarSumaSigma = br.ReadDouble()
        mvarSumaVar = br.ReadDouble()
        mvarSumaExp = br.ReadDouble()
        mvarPP0 = br.ReadDouble()
        mvarPP1 = br.ReadDouble()
    End Sub

    ''' <summary>
    ''' Sums add and P0, P1 multiply, so merging with an empty object leaves this one unchanged; p1
    ''' itself is only read.
    ''' </summary>
    Public Sub AgregaPerdidaPorPoliza(ByVal p1 As PerdidaColectiva)
        Me.mvarSumaEP = p1.mvarSumaEP + Me.mvarSumaEP
        Me.mvarSumaSigma = p1.mvarSumaSigma + Me.mvarSumaSigma
        Me.mvarSumaVar = p1.mvarSumaVar + Me.mvarSumaVar
        Me.mvarSumaExp = p1.mvarSumaExp + Me.mvarSumaExp
        Me.mvarPP0 = p1.mvarPP0 * Me.mvarPP0
        Me.mvarPP1 = p1.mvarPP1 * Me.mvarPP1
    End Sub

    ''' <summary>
    ''' Copies values field by field, so afterwards the two objects share no state.
    ''' </summary>
    Public Sub IgualaCon(ByVal newP As PerdidaColectiva)
        mvarSumaEP = newP.mvarSumaEP
        mvarSumaSigma = newP.mvarSumaSigma
        mvarSumaVar = newP.mvarSumaVar
        mvarSumaExp = newP.mvarSumaExp
        mvarPP0 = newP.mvarPP0
        mvarPP1 = newP.mvarPP1
    End Sub

    Public Sub Clear()
        mvarSumaEP = 0.0#
        mvarSumaSigma = 0.0#
        mvarSumaVar = 0.0#
        mvarSumaExp = 0.0#
        mvarPP0 = 1.0#
        mvarPP1 = 1.0#
    End Sub

    ''' <summary>
    ''' Expectation and sigma sum scale by c and variance by c squared, so Sigma(rho) of the result
    ''' is c times the original for any rho. Exposure, P0 and P1 are copied unchanged, and the
    ''' result is a new object with P untouched.
    ''' </summary>
    Public Shared Operator *(ByVal P As PerdidaColectiva, ByVal c As Double) As PerdidaColectiva
        Return New PerdidaColectiva(P.mvarSumaEP * c, P.mvarSumaSigma * c, P.mvarSumaVar * c * c, P.mvarSumaExp, P.mvarPP0, P.mvarPP1)
    End Operator

    ''' <summary>
    ''' The item's sigma goes into the sum of sigmas and its variance into the sum of variances,
    ''' which is what lets Sigma(rho) later interpolate between independent and fully correlated
    ''' items.
    ''' </summary>
    Public Sub AgregaIndividual(ByVal pInd As PerdidaIndividual)
        mvarSumaEP += pInd.Esperanza
        mvarSumaSigma += pInd.DesviacionEstandar
        mvarSumaVar += pInd.Varianza
        mvarSumaExp += pInd.ValorExpuesto
        mvarPP0 *= pInd.P0
        mvarPP1 *= pInd.P1
    End Sub

    Public Shared Function Nula() As PerdidaColectiva
        Return New PerdidaColectiva()
    End Function

    ''' <summary>
    ''' The individual loss gets Sigma(rho) as its standard deviation; expectation, exposure, P0 and
    ''' P1 pass through as stored.
    ''' </summary>
    Public Function ConvierteEnIndividual(ByVal rho As Double) As PerdidaIndividual
        Return New PerdidaIndividual(mvarSumaEP, Me.Sigma(rho), mvarSumaExp, mvarPP0, mvarPP1)
    End Function

    ''' <summary>
    ''' Both sigma sums are rescaled by the ratio of the after-policy sigma to Sigma(rho), so the
    ''' result's Sigma(rho) equals the after-policy sigma for this rho. Expectation, exposure, P0
    ''' and P1 come from the after-policy loss. Example: Sigma(rho) 10 and an after-policy sigma of
    ''' 6 give a factor of 0.6, so SumaSigma 12 becomes 7.2 and SumaVar 50 becomes 18.
    ''' </summary>
    Public Function CorrigePorPoliza(ByVal PerdidaDespuesDePoliza As PerdidaIndividual, ByVal rho As Double) As PerdidaColectiva
        Dim FactorCorreccion As Double
        Dim Pdp As PerdidaColectiva

        Dim SigmaAntes = Sigma(rho)
        Dim SigmaDespues = PerdidaDespuesDePoliza.DesviacionEstandar
        FactorCorreccion = 0.0#
        ' With no dispersion before the policy the factor stays 0, giving a result without
        ' dispersion instead of a division by zero.
        If SigmaAntes > 0.0# Then
            FactorCorreccion = SigmaDespues / SigmaAntes
        End If
        Pdp = New PerdidaColectiva(PerdidaDespuesDePoliza.Esperanza, _
            mvarSumaSigma * FactorCorreccion, _
            mvarSumaVar * (FactorCorreccion ^ 2), _
            PerdidaDespuesDePoliza.ValorExpuesto, _
            PerdidaDespuesDePoliza.P0, _
            PerdidaDespuesDePoliza.P1)
        Return Pdp
    End Function

    ''' <summary>
    ''' Scaling sigma by factor and variance by its square multiplies Sigma(rho) by factor for every
    ''' rho, while expectation and exposure stay as they are.
    ''' </summary>
    Public Sub EscalaSigmaPorFactor(ByVal factor As Double)
        mvarSumaSigma *= factor
        mvarSumaVar = mvarSumaVar * factor * factor
    End Sub

End Class

''' <summary>
''' Three separate PerdidaColectiva objects, one per loss class; the merge, copy, clear, scale and
''' file methods forward to each in the order Total, Retenida, Humana.
''' </summary>
<Serializable()> _
<CLSCompliant(True)> _
Public Class PerdidaColectivaMultiple

    Friend mvarTotal As New PerdidaColectiva()
    Friend mvarRetenida As New PerdidaColectiva()
    Friend mvarHumana As New PerdidaColectiva()

#Region "Constructores"

    Public Sub New()
        mvarTotal = New PerdidaColectiva()
        mvarRetenida = New PerdidaColectiva()
        mvarHumana = New PerdidaColectiva()
    End Sub

    ''' <summary>
    ''' Values are copied into freshly created components, so later changes to either object never
    ''' reach the other.
    ''' </summary>
    Public Sub New(ByVal newLoss As PerdidaColectivaMultiple)
        mvarTotal = New PerdidaColectiva()
        mvarRetenida = New PerdidaColectiva()
        mvarHumana = New PerdidaColectiva()

        mvarTotal.IgualaCon(newLoss.mvarTotal)
        mvarRetenida.IgualaCon(newLoss.Retenida)
        mvarHumana.IgualaCon(newLoss.Humana)
    End Sub

    ''' <summary>
    ''' Copies values from the arguments into the components already created by the field
    ''' initializers, so the arguments stay independent of this object.
    ''' </summary>
    Public Sub New(ByVal newTotal As PerdidaColectiva, _
                   ByVal newRetenida As PerdidaColectiva, _
                   ByVal newHumana As PerdidaColectiva)
        mvarTotal.IgualaCon(newTotal)
        mvarRetenida.IgualaCon(newRetenida)
        mvarHumana.IgualaCon(newHumana)
    End Sub

#End Region

#Region "Archivos"

    Public Sub GuardarBinario(ByVal bw As System.IO.BinaryWriter)
        mvarTotal.GuardaBinario(bw)
        mvarRetenida.GuardaBinario(bw)
        mvarHumana.GuardaBinario(bw)
    End Sub

    ''' <summary>
    ''' Reads the three components in the order GuardarBinario wrote them.
    ''' </summary>
    Public Shared Function LeerBinario(ByVal br As System.IO.BinaryReader) As PerdidaColectivaMultiple
        Dim PCM As New PerdidaColectivaMultiple()
        PCM.mvarTotal.LeerBinario(br)
        PCM.mvarRetenida.LeerBinario(br)
        PCM.mvarHumana.LeerBinario(br)
        Return PCM
    End Function

#End Region

#Region "Iguala, Agrega, Limpia"

    Public Sub IgualaCon(ByVal newP As PerdidaColectivaMultiple)
        mvarTotal.IgualaCon(newP.mvarTotal)
        mvarRetenida.IgualaCon(newP.mvarRetenida)
        mvarHumana.IgualaCon(newP.mvarHumana)
    End Sub

#End Region

#Region "Propiedades"

    ''' <summary>
    ''' Devuelve la componente de perdida </br>
    '''   1 --> Total
    '''   2 --> Retenida
    '''   3 --> Humana
    ''' </summary>
    Default Public ReadOnly Property PorClase(ByVal clase As ClaseDePerdida) As PerdidaColectiva
        Get
            ' The stored component itself is returned, so changes made through it change this
            ' object; any other class value yields Nothing.
            Select Case clase
                Case ClaseDePerdida.Total
                    Return mvarTotal
                Case ClaseDePerdida.Retenida
                    Return mvarRetenida
                Case ClaseDePerdida.Humana
                    Return mvarHumana
                Case Else
                    Return Nothing
            End Select
        End Get
    End Property


    ''' <summary>
    ''' Devuelve el objeto Pérdida que corresponde a la perdida total.
    ''' </summary>
    Public ReadOnly Property Total() As PerdidaColectiva
        Get
            Return mvarTotal
        End Get
    End Property

    ''' <summary>
    ''' Devuelve el objeto Pérdida que corresponde a la perdida retenida.
    ''' </summary>
    Public ReadOnly Property Retenida() As PerdidaColectiva
        Get
            Return mvarRetenida
        End Get
    End Property

    ''' <summary>
    ''' Devuelve el objeto Pérdida que corresponde a la perdida humana.
    ''' </summary>
    Public ReadOnly Property Humana() As PerdidaColectiva
        Get
            Return mvarHumana
        End Get
    End Property

#End Region

#Region "Métodos"

    ''' <summary>
    ''' Each component of p1 is merged into the matching component here, never across classes.
    ''' </summary>
    Public Sub AgregaColectivaMultiple(ByVal p1 As PerdidaColectivaMultiple)
        mvarTotal.AgregaPerdidaPorPoliza(p1.mvarTotal)
        mvarRetenida.AgregaPerdidaPorPoliza(p1.mvarRetenida)
        mvarHumana.AgregaPerdidaPorPoliza(p1.mvarHumana)
    End Sub

    Public Sub AgregaIndividualMultiple(ByVal p1 As PerdidaIndividualMultiple)
        mvarTotal.AgregaIndividual(p1.mvarTotal)
        mvarRetenida.AgregaIndividual(p1.mvarRetenida)
        mvarHumana.AgregaIndividual(p1.mvarHumana)
    End Sub

    Public Sub Clear()
        mvarTotal.Clear()
        mvarRetenida.Clear()
        mvarHumana.Clear()
    End Sub

    ''' <summary>
    ''' Each component of the result receives a copy of the scaled component, and P is left
    ''' unchanged.
    ''' </summary>
    Public Shared Operator *(ByVal P As PerdidaColectivaMultiple, ByVal c As Double) As PerdidaColectivaMultiple
        Dim PCM As New PerdidaColectivaMultiple()
        PCM.mvarTotal.IgualaCon(P.mvarTotal * c)
        PCM.mvarRetenida.IgualaCon(P.mvarRetenida * c)
        PCM.mvarHumana.IgualaCon(P.mvarHumana * c)
        Return PCM
    End Operator


    Public Shared Function Nula() As PerdidaColectivaMultiple
        Dim PCM As New PerdidaColectivaMultiple()
        PCM.mvarTotal = PerdidaColectiva.Nula()
        PCM.mvarRetenida = PerdidaColectiva.Nula()
        PCM.mvarHumana = PerdidaColectiva.Nula()
        Return PCM
    End Function

    ''' <summary>
    ''' EspCapas is ByRef and is redimensioned first, so the caller receives a new zeroed array
    ''' indexed 0 to NumCapas whatever it passed in. Without a policy the retained expectation goes
    ''' into EspCapas(1), which needs at least one layer, and this same instance is returned rather
    ''' than a copy.
    ''' </summary>
    Public Function AplicaLimitePoliza(ByVal Cabpol As CabezaPoliza, ByVal rho As Double, ByRef EspCapas As Double()) As PerdidaColectivaMultiple
        ReDim EspCapas(Cabpol.NumCapas)
        Select Case Cabpol.Tipo
            Case TiposPoliza.NINGUNA
                'No hay nada que hacer
                EspCapas(1) = Retenida.Esperanza
                Return Me


            ' Only the total component is collapsed into one distribution with Sigma(rho).
            ' AplicaCapasMultiple, which also receives EspCapas, yields the after-policy loss, and
            ' CorrigePorPoliza then reads that loss's total and retained parts.
            Case TiposPoliza.RIESGO_UNICO
                Dim PerdidaAntes As New PerdidaIndividual()
                PerdidaAntes = mvarTotal.ConvierteEnIndividual(rho)
                Dim E(0) As Double
                Dim PerdidaDespues As PerdidaIndividualMultiple = _
                    PerdidaAntes.AplicaCapasMultiple(Cabpol, EspCapas)
                Return CorrigePorPoliza(PerdidaDespues, rho)


            ' Same sequence as the single-risk case.
            Case TiposPoliza.AGREGADO_ANUAL
                Dim PerdidaAntes As PerdidaIndividual
                PerdidaAntes = mvarTotal.ConvierteEnIndividual(rho)
                Dim E(0) As Double
                Dim PerdidaDespues As PerdidaIndividualMultiple = PerdidaAntes.AplicaCapasMultiple(Cabpol, EspCapas)
                Return CorrigePorPoliza(PerdidaDespues, rho)


            Case Else
                Throw New IndexOutOfRangeException("Desde Aplica Límite Póliza: tipo de póliza incorrecto")

        End Select
    End Function


    ''' <summary>
    ''' Crea un nuevo objeto PerdidaColectivaMultiple en el que las componentes total y retenida
    ''' de la perdida han sido corregidas mediante el método
    ''' CorrigePorPoliza(ByVal PerdidaDespuesDePoliza As PerdidaIndividual, ByVal rho As Double) As PerdidaColectiva </br>
    ''' </summary>
    ''' <param name="PerdidaDespuesPoliza">Objeto PerdidaIndividualMultiple que contiene los mismos objetos por clase de perdida
    ''' que los de este objeto, pero fueron obtenida por la aplicación de un limite de poliza (función 
    ''' AplicaLimitePoliza)</param>
    Public Function CorrigePorPoliza(ByVal PerdidaDespuesPoliza As PerdidaIndividualMultiple, ByVal rho As Double) As PerdidaColectivaMultiple
        Dim pTot As PerdidaColectiva
        Dim pRet As PerdidaColectiva

        pTot = mvarTotal.CorrigePorPoliza(PerdidaDespuesPoliza.Total, rho)
        pRet = mvarRetenida.CorrigePorPoliza(PerdidaDespuesPoliza.Retenida, rho)
        ' Humana is passed through without correction; the constructor copies its values, so the
        ' result shares no state with this object.
        Return New PerdidaColectivaMultiple(pTot, pRet, mvarHumana)
    End Function

    ''' <summary>
    ''' Recupera la razon de las esperanzas (pNeta/pBruta) desde 2 objetos PerdidaColectivaMultiple
    ''' y los retorna en un array de 3 compontentes D(1:3). D(0) siempre sera 0.</br>
    ''' Si un denominador esta en cero, el cociente es 1.
    ''' </summary>
    Public Shared Function CocientesDeEsperanzas(ByVal pBruta As PerdidaColectivaMultiple, _
                                                 ByVal pNeta As PerdidaColectivaMultiple) As Double()
        ' Example: a gross total expectation of 200 and a net one of 150 give Dr(1) = 0.75; the
        ' 1-to-3 layout matches what MultiplicaPorFactores reads.
        Dim Dr(3) As Double
        If pBruta.mvarTotal.mvarSumaEP = 0.0# Then
            Dr(1) = 1.0#
        Else
            Dr(1) = pNeta.mvarTotal.mvarSumaEP / pBruta.mvarTotal.mvarSumaEP
        End If
        If pBruta.mvarRetenida.mvarSumaEP = 0.0# Then
            Dr(2) = 1.0#
        Else
            Dr(2) = pNeta.mvarRetenida.mvarSumaEP / pBruta.mvarRetenida.mvarSumaEP
        End If
        If pBruta.mvarHumana.mvarSumaEP = 0.0# Then
            Dr(3) = 1.0#
        Else
            Dr(3) = pNeta.mvarHumana.mvarSumaEP / pBruta.mvarHumana.mvarSumaEP
        End If
        Return Dr
    End Function

#End Region

End Class

''' <summary>
''' Being a structure, assignment and by-value passing copy all three numbers, and the default value
''' has all three at zero.
''' </summary>
<Serializable()> _
<CLSCompliant(True)> _
Public Structure PrimaMultiple
    Friend mvarTotal As Double
    Friend mvarRetenida As Double
    Friend mvarHumana As Double

    Public Sub GuardarBinario(ByVal bw As System.IO.BinaryWriter)
        bw.Write(mvarTotal)
        bw.Write(mvarRetenida)
        bw.Write(mvarHumana)
    End Sub

    ''' <summary>
    ''' Reads the three doubles in the order GuardarBinario writes them.
    ''' </summary>
    Shared Function LeerBinario(ByVal br As System.IO.BinaryReader) As PrimaMultiple
        Dim pr As New PrimaMultiple()
        pr.mvarTotal = br.ReadDouble()
        pr.mvarRetenida = br.ReadDouble()
        pr.mvarHumana = br.ReadDouble()
        Return pr
    End Function

    Public Sub New(ByVal prima As PrimaMultiple)
        mvarTotal = prima.mvarTotal
        mvarRetenida = prima.mvarRetenida
        mvarHumana = prima.mvarHumana
    End Sub

    Public Sub New(ByVal total As Double, _
                   ByVal retenida As Double, _
                   ByVal humana As Double)
        mvarTotal = total
        mvarRetenida = retenida
        mvarHumana = humana
    End Sub

    ''' <summary>
    ''' Devuelve la componente de perdida </br>
    '''   1 --> Total
    '''   2 --> Retenida
    '''   3 --> Humana
    ''' </summary>
    Default Public ReadOnly Property PorClase(ByVal clase As ClaseDePerdida) As Double
        Get
            ' An unknown class value falls through the Select and returns 0, the default of ret.
            Dim ret As Double
            Select Case clase
                Case ClaseDePerdida.Total
                    ret = mvarTotal
                Case ClaseDePerdida.Retenida
                    ret = mvarRetenida
                Case ClaseDePerdida.Humana
                    ret = mvarHumana
                Case Else

            End Select
            Return ret
        End Get
    End Property

    Public ReadOnly Property Total() As Double
        Get
            Return mvarTotal
        End Get
    End Property

    ''' <summary>
    ''' Devuelve el valor que corresponde a la perdida retenida.
    ''' </summary>
    Public ReadOnly Property Retenida() As Double
        Get
            Return mvarRetenida
        End Get
    End Property

    ''' <summary>
    ''' Devuelve el valor que corresponde a la perdida humana.
    ''' </summary>
    Public ReadOnly Property Humana() As Double
        Get
            Return mvarHumana
        End Get
    End Property

    Public Sub Clear()
        mvarTotal = 0.0#
        mvarRetenida = 0.0#
        mvarHumana = 0.0#
    End Sub

    ''' <summary>
    ''' Adds component by component into a new value; neither operand changes.
    ''' </summary>
    Public Shared Operator +(ByVal P1 As PrimaMultiple, ByVal P2 As PrimaMultiple) As PrimaMultiple
        Dim ret As PrimaMultiple
        ret.mvarTotal = P1.mvarTotal + P2.mvarTotal
        ret.mvarRetenida = P1.mvarRetenida + P2.mvarRetenida
        ret.mvarHumana = P1.mvarHumana + P2.mvarHumana
        Return ret
    End Operator

    ''' <summary>
    ''' Agrega una perdidaPoliza de tipo PerdidaIndividualMultiple
    ''' Inicialmente esta funcion se pensó agregar la esperanza de la perdida individual para
    ''' la elaboración de las primas comerciales.
    ''' </summary>
    Public Sub AgregaIndividualMultiple(ByVal p1 As PerdidaIndividualMultiple)
        ' Only expectations are accumulated; sigma, variance and exposure of the individual losses
        ' are not used.
        mvarTotal += p1.mvarTotal.Esperanza
        mvarRetenida += p1.mvarRetenida.Esperanza
        mvarHumana += p1.mvarHumana.Esperanza
    End Sub

    ''' <summary>
    ''' Agrega una perdidaPoliza de tipo PerdidaColectivaMultiple
    ''' </summary>
    Public Sub AgregaColectivaMultiple(ByVal p As PerdidaColectivaMultiple)
        mvarTotal += p.Total.mvarSumaEP
        mvarRetenida += p.Retenida.mvarSumaEP
        mvarHumana += p.Humana.mvarSumaEP
    End Sub

    ''' <summary>
    ''' Reads indices 1 to 3 and ignores index 0, matching the array returned by
    ''' CocientesDeEsperanzas; a shorter array raises IndexOutOfRangeException.
    ''' </summary>
    Public Sub MultiplicaPorFactores(ByVal factRetencion() As Double)
        mvarTotal *= factRetencion(1)
        mvarRetenida *= factRetencion(2)
        mvarHumana *= factRetencion(3)
    End Sub

    Public Shared Operator *(ByVal P As PrimaMultiple, ByVal constante As Double) As PrimaMultiple
        Return New PrimaMultiple( _
                        P.mvarTotal * constante, _
                        P.mvarRetenida * constante, _
                        P.mvarHumana * constante)
    End Operator

    ''' <summary>
    ''' As a structure method it overwrites the variable or array element it is called on, which
    ''' SetEPEdificio in ResultadosEscenario uses to update a building entry in place.
    ''' </summary>
    Public Sub IgualaCon(ByVal newPrimaMultiple As PrimaMultiple)
        Me.mvarTotal = newPrimaMultiple.mvarTotal
        Me.mvarRetenida = newPrimaMultiple.mvarRetenida
        mvarHumana = newPrimaMultiple.mvarHumana
    End Sub

End Structure

''' <summary>
''' Threat arrays and scenario lists are used from index 1; index 0 is never read as a threat or
''' scenario.
''' </summary>
<CLSCompliant(True)> _
Public Module PMLFunctions

#Region "PML"

    ''' <summary>
    ''' Beta(i) holds the rate for threat i at loss X and stays 0 for an inactive threat, while
    ''' Beta(0) accumulates the sum over active threats, which is the value the search functions
    ''' read.
    ''' </summary>
    Public Function BetaAnu(ByVal X As Double, ByVal Clase As ClaseDePerdida, _
                    ByVal Amenazas() As ResultadosAmenaza, ByVal rho As Double) As Double()

        Dim nAme, i As Integer
        Dim Beta() As Double
        nAme = UBound(Amenazas)
        ReDim Beta(nAme)

        For i = 1 To nAme
            If Amenazas(i).Activa Then
                Beta(i) = BetaAnuUnaAmenaza(X, Clase, Amenazas(i), rho)
                Beta(0) += Beta(i)
            End If
        Next i

        Return Beta
    End Function

    ''' <summary>
    ''' Inverts BetaAnu: finds the loss X in (0, Lim] whose total annual exceedance rate equals
    ''' Yobj. It uses false position on log(rate) against X, between a low-loss end Ap2 with its
    ''' rate above Yobj and a high-loss end Ap3 with its rate below it. Yobj must be positive, since
    ''' its log and a division by it are taken, and a Lim of 0 or less returns 0.
    ''' </summary>
    Public Function NuaBeta(ByVal Yobj As Double, ByVal Lim As Double, ByVal Clase As ClaseDePerdida, _
                                   ByVal Amenazas() As ResultadosAmenaza, ByVal rho As Double, _
                                   ByVal XTanteo As Double) As Double

        Dim Ap2Yobj, Ap3Yobj As Double
        Dim Ap2X, Ap3X As Double
        Dim betaXnu As Double
        Dim X_A As Double
        Dim Kapa, EA, ER As Double

        If (Lim <= 0.0#) Then
            Return 0.0#
        End If

        Ap2X = 0.00000001 'Deuda 1E-8
        Ap2Yobj = BetaAnu(Ap2X, Clase, Amenazas, rho)(0)
        Ap3X = Lim * 0.99999995 'Deuda 1-5E-8 
        Ap3Yobj = BetaAnu(Ap3X, Clase, Amenazas, rho)(0)

        ' If even a near-zero loss is exceeded less often than Yobj asks, no loss reaches the
        ' target rate and the smallest probe, 1e-8, is returned.
        If Yobj > Ap2Yobj Then
            Return 0.00000001
        End If

        'See if I have a guess by an input value
        If XTanteo > 0.0# Then
            Kapa = 1.2
            Do 'this loop is to ensure that Ap2Yobj > Yobj
                Ap2X = XTanteo / kapa
                Ap2Yobj = BetaAnu(Ap2X, Clase, Amenazas, rho)(0)
                If Ap2Yobj > Yobj Then
                    Exit Do
                End If
                kapa *= kapa
            Loop
            Kapa = 1.2
            Do 'this loop is to ensure that Ap3Yobj < Yobj
                Ap3X = XTanteo * kapa
                Ap3Yobj = BetaAnu(Ap3X, Clase, Amenazas, rho)(0)
                If Ap3Yobj < Yobj Then
                    Exit Do
                End If
                kapa *= kapa
            Loop
        End If


        ' An upper end with a rate of 0 is given the same tiny rate as in NuaBetaUnaAmenaza,
        ' which keeps its log finite.
        If Ap3Yobj = 0.0# Then
            Ap3Yobj = 0.00000000000000000001
        End If

        'Lo tomaré de 'punto inicial'
        Dim T_oldx As Double 
        T_oldx = Lim

        Do
            ' Straight-line interpolation in log rate. Example: Ap2X 0 with rate 0.1, Ap3X 100
            ' with rate 0.001 and Yobj 0.01 give (ln 0.01 - ln 0.1) / (ln 0.001 - ln 0.1) = 0.5,
            ' so X_A = 50.
            X_A = Ap2X + (Log(Yobj) - Log(Ap2Yobj)) * (Ap3X - Ap2X) / (Log(Ap3Yobj) - Log(Ap2Yobj))
            If X_A > Lim Then
                X_A = 0.9999999
            End If

            betaXnu = 0.0#
            betaXnu = BetaAnu(X_A, Clase, Amenazas, rho)(0) + betaXnu
            ' Taking 0.9 of Ap3Yobj keeps the rate positive so its log stays finite; when Ap3Yobj
            ' lies below Yobj, the update below then moves the high end to X_A.
            If betaXnu = 0.0# Then
                'Para que se corrija en la siguiente iteración
                betaXnu = 0.9 * Ap3Yobj
            End If
            'hay error en la x ?
            ER = Abs(X_A - T_oldx) / T_oldx
            'hay error en la Y ?
            EA = Abs(betaXnu - Yobj) / Yobj

            ' The loop ends only when X moves by less than a relative 1e-8 or the rate comes
            ' within a relative 1e-8 of Yobj; on the first pass the change in X is measured
            ' against Lim.
            If EA < 0.00000001 Or ER < 0.00000001 Then
                Exit Do
            End If

            T_oldx = X_A
            ' The new point replaces the end whose rate lies on the same side of Yobj, so Ap2
            ' stays above the target and Ap3 below it.
            If (betaXnu - Yobj) * (Ap2Yobj - Yobj) > 0.0# Then
                Ap2Yobj = betaXnu
                Ap2X = X_A
            Else
                Ap3Yobj = betaXnu
                Ap3X = X_A
            End If
        Loop

        If X_A > Lim Then
            X_A = Lim
        End If

        NuaBeta = X_A
    End Function

    ''' <summary>
    ''' Same search as NuaBeta for a single threat and without a guess. The high end is Lim itself,
    ''' and its rate is taken as 1e-20 instead of being evaluated, which treats losses at Lim as
    ''' practically never exceeded and keeps that log finite.
    ''' </summary>
    Public Function NuaBetaUnaAmenaza(ByVal Yobj As Double, ByVal Lim As Double, _
                                             ByVal Clase As ClaseDePerdida, ByVal Amenaza As ResultadosAmenaza, _
                                             ByVal rho As Double) As Double

        Dim Ap2Yobj, Ap3Yobj As Double
        Dim Ap2X, Ap3X As Double
        Dim betaXnu As Double
        Dim X_A As Double
        Dim EA, ER As Double

        If (Lim <= 0.0#) Then
            Return 0.0#
        End If

        Ap2X = 0.00000001 'Deuda 1E-8
        Ap2Yobj = BetaAnuUnaAmenaza(Ap2X, Clase, Amenaza, rho)
        Ap3X = Lim
        Ap3Yobj = 0.00000000000000000001

        If Yobj > Ap2Yobj Then
            Return 0.00000001
        End If

        Dim T_oldx As Double 
        T_oldx = Lim
        Do
            X_A = Ap2X + (Log(Yobj) - Log(Ap2Yobj)) * (Ap3X - Ap2X) / (Log(Ap3Yobj) - Log(Ap2Yobj))
            If X_A > Lim Then
                X_A = 0.9999999
            End If

            betaXnu = 0.0#
            betaXnu = BetaAnuUnaAmenaza(X_A, Clase, Amenaza, rho) + betaXnu
            If betaXnu = 0.0# Then
                'Para que se corrija en la siguiente iteración
                betaXnu = 0.9 * Ap3Yobj
            End If

            'hay error en la x ?
            ER = Abs(X_A - T_oldx) / T_oldx
            'hay error en la Y ?
            EA = Abs(betaXnu - Yobj) / Yobj

            If EA < 0.00000001 Or ER < 0.00000001 Then
                Exit Do
            End If

            T_oldx = X_A
            If (betaXnu - Yobj) * (Ap2Yobj - Yobj) > 0.0# Then
                Ap2Yobj = betaXnu
                Ap2X = X_A
            Else
                Ap3Yobj = betaXnu
                Ap3X = X_A
            End If
        Loop

        If X_A > Lim Then
            X_A = Lim
        End If

        NuaBetaUnaAmenaza = X_A
    End Function

    ''' <summary>
    ''' Sums, over the threat's scenarios, the scenario frequency times the probability that the
    ''' scenario loss, collapsed with Sigma(rho), exceeds X. Example: frequencies 0.1 and 0.02 with
    ''' exceedance probabilities 0.3 and 0.9 give 0.03 + 0.018 = 0.048.
    ''' </summary>
    Public Function BetaAnuUnaAmenaza(ByVal X As Double, ByVal Clase As ClaseDePerdida, _
                                             ByVal Amenaza As ResultadosAmenaza, ByVal rho As Double) As Double

        Dim BETAUnaAmenaza As Double
        Dim pC As New PerdidaColectiva()
        Dim pInd As PerdidaIndividual
        Dim i As Integer

        BETAUnaAmenaza = 0.0#

        For i = 1 To Amenaza.NumEscenarios
            ' An unknown class never assigns pC, so it stays the empty object created above; its
            ' zero exposure skips every scenario and the rate is 0.
            Select Case Clase
                Case ClaseDePerdida.Total
                    pC = Amenaza.Perdida(i).Total
                Case ClaseDePerdida.Retenida
                    pC = Amenaza.Perdida(i).Retenida
                Case ClaseDePerdida.Humana
                    pC = Amenaza.Perdida(i).Humana
            End Select
            ' Scenarios with no exposure or no expected loss add nothing and are not converted.
            If pC.Expuesto > 0 And pC.Esperanza > 0.0# Then
                pInd = pC.ConvierteEnIndividual(rho)
                BETAUnaAmenaza += Amenaza.Frecuencia(i) * pInd.ProbExcedencia(X)
                ' A NaN sum triggers Debugger.Break; the value is not corrected and carries into
                ' the result.
                If Double.IsNaN(BETAUnaAmenaza) Then
                    System.Diagnostics.Debugger.Break()
                End If
            End If
        Next i
        BetaAnuUnaAmenaza = BETAUnaAmenaza
    End Function

#End Region

End Module

#End Region
