Imports System.Math
Imports WELTEZO.Seguro
Imports WELTEZO.RandomFunctions
Imports WELTEZO.RandomFunctions.VariableAleatoria
Imports WELTEZO.CopiaProfunda

''' <summary>
''' La Idea detrás de esta clase es que almacene la información de Esperanza, Desviación standard y exposición de una Perdida Individual.
''' Y calcule las cosas importantes de lo que ocurre cuando se le llaman ciertas rutinas.
''' Representa en sí parámetros de una beta como que tal vez no, pues ciertamente no es exactamente el mismo resultado, cuando se combinan Betas luego de retenciones
''' que conformar una función con la desviacion estandar original dada pues no es exactamente la original, lo bueno es que siempre es mayor a la que se entrega.
'''  http://www.itl.nist.gov/div898/handbook/eda/section3/eda366h2.htm
''' http://www.math.uah.edu/stat/special/BetaDistribution.xhtml
''' OJO que los parámetros de alfa y beta de una distribución beta son diferentes a los parámetros usados para decir que la prob de un individuo es la probabilidad
''' alfa, y el factor de desviación es la beta para determinar la desviacion de este individuo con respecto a la globa (Vease GLM). En el caso de la variable random llamada
''' loss en dicha tesis, para la cola de los graves, la esperanza era Alfa*Beta y la sigma relativa era
'''
'''
''' </summary>
''' <remarks></remarks>
<System.Serializable(), System.CLSCompliant(True)> _
Public Class PerdidaIndividual

    Dim mvarEsperanza As Double
    Dim mvarSigma As Double
    Dim mvarExpuesto As Double
    Dim mvarP0 As Double
    Dim mvarP1 As Double

    ''' <summary>
    ''' Shared and writable, so a change moves the cut-offs of every instance in BrutaANeta and
    ''' ObtenerABFicticia.
    ''' </summary>
    Public Shared Epsilon As Double = 0.0001


    ''' <summary>
    ''' Crea una copia profunda
    ''' </summary>
    ''' <param name="old"></param>
    ''' <returns></returns>
    ''' <remarks>Distinta a Clone puesto corregeix algo que hay alli</remarks>
    Function SuperClon(ByVal old As PerdidaIndividual) As PerdidaIndividual
        ' The argument is copied, and the instance the method is called on plays no part.
        Return WELTEZO.CopiaProfunda.CopiaProfunda.SuperClon(old)
    End Function


    ''' <summary>
    ''' Coeficiente de Variación de la perdida
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property CoeficienteDeVariacion() As Double
        Get
            ' A zero or negative mean or exposure gives 0. ProbExcedencia reads a coefficient
            ' under 0.0001 as a constant loss.
            If mvarEsperanza > 0 And mvarExpuesto > 0 Then
                Return mvarSigma / mvarEsperanza
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Coeficiente de Variación de la perdida
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property SigmaRelativa() As Double
        Get
            If mvarExpuesto > 0 Then
                Return mvarSigma / mvarExpuesto
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Coeficiente de Variación de la perdida
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property VarianzaRelativa() As Double
        Get
            If mvarExpuesto > 0 Then
                Return (mvarSigma / mvarExpuesto) ^ 2
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Coeficiente de Variación de la perdida
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property EsperanzaRelativa() As Double
        Get
            If mvarExpuesto > 0 Then
                Return mvarEsperanza / mvarExpuesto
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' La Esperanza del Daño. (1-P0-P1)esp
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>Esta es el valor esperado de la perdida, incluyendo no ocurrencia de la cola humana o de la totalidad. Para Saber siempre debe saber
    ''' si es ano (no sucede la cola humana), para saber el (1-P0-P1)esp no sólo semi positiva de subsecuente (Depende de la cola humana que suba</remarks>
    ReadOnly Property Esperanza() As Double
        Get
            Return mvarEsperanza
        End Get
    End Property

    ''' <summary>
    ''' Desviacion estandar de la cola de los graves
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property DesviacionEstandar() As Double
        Get
            Return mvarSigma
        End Get
    End Property

    ''' <summary>
    ''' La Varianza del Daño
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>Esta es la varianza del daño incluyendo todas aquellas sce sin importar que la cola humana no</remarks>
    ReadOnly Property Varianza() As Double
        Get
            Return mvarSigma ^ 2
        End Get
    End Property

    ''' <summary>
    ''' El Valor Expuesto de esta Perdida
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property ValorExpuesto() As Double
        Get
            Return mvarExpuesto
        End Get
    End Property


    ''' <summary>
    ''' Corresponde a la información que se pide almacenar con IgualaIntegra, y por ende se está traspasando con newP.mvarP0 y newP.mvarP1
    ''' Corresponde a la probabilidad de tener cero daño o la prob de tener totalidad (capsula de las graves)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property P0() As Double
        Get
            Return mvarP0
        End Get
    End Property


    ''' <summary>
    ''' Corresponde a la información que se pide almacenar con IgualaIntegra, y por ende se está traspasando con newP.mvarP0 y newP.mvarP1
    ''' Si se quiere la prob de totalidad, debe ingresar acá
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property P1() As Double
        Get
            Return mvarP1
        End Get
    End Property

    ''' <summary>
    ''' Se multiplica la perdida por un factor constante
    ''' </summary>
    ''' <param name="p1"></param>
    ''' <param name="c"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Operator *(ByVal p1 As PerdidaIndividual, ByVal c As Double) As PerdidaIndividual
        Dim lNew As New PerdidaIndividual
        lNew.IgualaCon(p1)
        ' Only the mean and sigma scale. Exposure, P0 and P1 keep the values copied from p1. For
        ' example, mean 2, sigma 1 and exposure 10 times 0.5 give mean 1, sigma 0.5 and exposure
        ' 10.
        lNew.mvarEsperanza = p1.mvarEsperanza * c
        lNew.mvarSigma = p1.mvarSigma * c
        Return lNew
    End Operator

    ''' <summary>
    ''' Para Sumar dos Perdidas que se asume no son independientes
    ''' </summary>
    ''' <param name="p1"></param>
    ''' <param name="p2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Operator +(ByVal p1 As PerdidaIndividual, ByVal p2 As PerdidaIndividual) As PerdidaIndividual
        Dim lNew As New PerdidaIndividual
        lNew.mvarEsperanza = p1.mvarEsperanza + p2.mvarEsperanza
        ' Adding standard deviations gives the fully correlated case. It is the largest value
        ' sd(X+Y) can take, because sd(X+Y) <= sd(X) + sd(Y).
        lNew.mvarSigma = p1.mvarSigma + p2.mvarSigma
        lNew.mvarExpuesto = p1.mvarExpuesto + p2.mvarExpuesto
        ' S1.P0 = Pr(S1 = 0) and S2.P0 = Pr(S2 = 0) Entonces hay forma de saber combinado Pr(S1+S2=0)= P0,12 =P0,1*P0,2? por independencia debe ser, pero pueden ser dependientes, por lo que Combinado P0 >=P0,1*P0,2
        lNew.mvarP0 = Min(p1.mvarP0, p2.mvarP0) 'Pr(S1=0 y S2=0) (1-P0 conjunto)=Pr(S1>0 o S2>0) <= Pr(S1>0)+Pr(S2>0)=1-P0,1+1-p0,2, Resultado: P0 conjunto >= P0,1*P0,2
        lNew.mvarP1 = Min(p1.mvarP1, p2.mvarP1) 'Pr(S1=1 y S2=1) (p1 conjunto)= Pr(S1=1 y S2=1) <= Pr(S2=1) Combinado: P1,1 <= P1
        Return lNew
    End Operator

    ''' <summary>
    ''' Se Usa porque no sirve IgualaCon, ya que igualaCon modifica el objeto que lo recibe (Como un cctor), por lo que
    ''' Cada vez que se suma un viejo con un nuevo y se iguala, se borra el dato antiguo y por lo tanto hay que actualizar.
    ''' Con El problema es que no se puede saber si pretende modificar el original, o simplemente inicializar un nuevo objeto.
    ''' </summary>
    ''' <param name="newP"></param>
    ''' <remarks></remarks>
    Public Sub IgualaCon(ByVal newP As PerdidaIndividual)
        mvarEsperanza = newP.mvarEsperanza
        mvarSigma = newP.mvarSigma
        mvarExpuesto = newP.mvarExpuesto
        mvarP0 = newP.mvarP0
        mvarP1 = newP.mvarP1
    End Sub

    ''' <summary>
    ''' Igual que así inicializa.
    ''' OJO QUE ESTA VINCULADAS las propiedades P0 y P1.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        mvarEsperanza = 0
        mvarSigma = 0
        mvarExpuesto = 0
        ' The empty loss is a certain zero, so P0 starts at 1. Clear must keep the same state.
        mvarP0 = 1
        mvarP1 = 0
    End Sub

    ''' <summary>
    ''' Si la perdida tiene P0=0.2, P1=0.1,  esp=$1, sigma $2, expuesto = 10 significa que la perdida individual tenía una probabilidad de 0.2 de sufrir 0, 0.1 de sufrir la totalidad
    ''' dado que tenía algo, este algo tenía un perdida promedio de $1 y una desviación de estandar de $2. 
    ''' Ahora, Si yo quiero obtener parametros a y b de beta ficticia, solamente deberé incluir los datos de la condición de seguros de una siniestralidad.
    ''' Es decir, el Coa de 0.2, la retención de 0.1 etc. Y ahora se tendrá un esp de $0.61  y una desviación de 1.02, el por qué de estos resultados es pq
    ''' Si el coa fuese de 1 (Todo lo sufre la cía), El gasto promedio seria $1* expuesto (prob sería =1), y si se sabe pq esta formado el error entonces su
    ''' sigma sería de $2*expuesto para calcular Esp y Varianza en este caso simplemente habría que dividir las $1 y la sigma de 2*expuesto*(1-coa) y (1-coa)^2
    ''' para que esto ocurra sólo bastaría con traerse los datos desde el constructor o Siniestralidad, y retrotraerlos empezando dividiendo entre (1-coa).
    ''' Más importante es que si adicionalmente por la retención, la prob de no ocurrencia de algo es 0.2, entonces se deberán dividir los resultados por
    ''' (1-0.2). Si la de la totalidad era de 0.1, también se corrigen los resultados dividiéndolos por (1-0.2-0.1) esto se conoce como
    ''' retrotraer,  Pero entonces, qué se entiende por la esperanza de 0.61 (No son las 2 veces que terminó en total perdida, pues esto sólo hubiese
    ''' ocurrido si  ella tenía una prob base de daño de por lo menos 0.2*0.1*0.1 (es la probabilidad de sufrir un daño equivalente a E, o 2E), no, 0.61
    ''' Es la esperanza del daño, es decir de las posibilidades de por lo menos 20% de peligro, el promedio de la pérdida de la amenaza. 
    ''' Si todos tuvieran un 100% de probabilidad de sufrir un 80% de S1, entonces con el coa y la retención del 20%, los estadisticos obtenidos son
    ''' de 0.61 y 1.02 (0.61*3.3), vale decir que la amenaza empieza a hacer daño cada vez, existiendo sólo expuesto, probabilidad de S1 y Probabilidad
    ''' de Pérdida total.
    ''' Información Extra, Se acaba de hacer los capas y se determina que cada capa tendrá 0.3 probabilidad de llegar a daños en dicha capa. El archivo
    ''' Nom 2005 base Xistratum me permite obtener la esperanza y la varianza de las capas inferiores de todos los 32 Xistratums. Cada Xistratum tendrá
    ''' asociada una Beta determinada por los parametros que lo conforman, en función de los montos máximos tipos de las grandes amenacas, la tasa beta
    ''' de las pequeñas amenazas. y el ponderador de desviación estandar. Yo podría isntanciar para cada capa un objeto perdida individual, y calcularle
    ''' la beta (Y la contingencia). Sin embargo para ser más eficiente, tomaré como única probabilidad de que ocurra cualquier ocurrencia de alguna capa el 1
    ''' de tal manera que simplemente se obtendrán esperandoas, varianzas y covarianzasz.
    ''' Hay que tener cuidado porque este sólo es útil para calcular un máximo por capa, no el excedente, pues el excedente en principio depende que la capa ahi
    ''' ocurrió con anterioridad, para calcularlo seriamente hay que desagregarlo a su forma más pequeña. Es decir repartir a cada contrato el capa correspon
    ''' diente. Para lo cual hay que analizar la divisibilidad del riesgo.
    ''' </summary>
    ''' <param name="Esperanza">La esperanza de que suceda cierta cosa. O puede subsecuentemente ser la esperanza subsecuente de que suceda cierta cosa
    ''' Depende el caso</param>
    ''' <param name="Sigma">La Desviacion standard dada que sucede X? ASumiendo que existe las posibilidades sin comprometer los pcas</param>
    ''' <param name="Expuesto"></param>
    ''' <param name="P0"></param>
    ''' <param name="P1"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Esperanza As Double, ByVal Sigma As Double, ByVal Expuesto As Double, ByVal P0 As Double, ByVal P1 As Double)
        mvarEsperanza = Esperanza
        mvarSigma = Sigma
        mvarExpuesto = Expuesto
        mvarP0 = P0
        mvarP1 = P1
    End Sub

    ''' <summary>
    ''' Borra los datos de la variable, devolviéndoles su esencia.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Clear()
        mvarEsperanza = 0
        mvarSigma = 0
        mvarExpuesto = 0
        mvarP0 = 1
        mvarP1 = 0
    End Sub


    ''' <summary>
    ''' Crea una perdida Nula
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Shared Function Nula() As PerdidaIndividual
        Return New PerdidaIndividual()
    End Function

    ''' <summary>
    ''' crea una perdida total
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Shared Function Total(ByVal expuesto As Double) As PerdidaIndividual
        ' A total loss: the mean equals the exposure, there is no spread and P1 is 1.
        Return New PerdidaIndividual(expuesto, 0, expuesto, 0, 1)
    End Function

    ''' <summary>
    ''' Saca la Perdida Rerafl, que se obtiene de multiplicar todo por mi porcentaje de participación del siniestro.
    ''' </summary>
    ''' <param name="FactordeDeRetencion"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SacaRetenida(ByVal FactordeDeRetencion As Double) As PerdidaIndividual
        ' Mean, sigma and exposure scale together, and P0 and P1 stay as they are. For example, a
        ' factor of 0.3 on mean 50 and exposure 200 gives 15 and 60.
        Return New PerdidaIndividual(mvarEsperanza * FactordeDeRetencion, mvarSigma * FactordeDeRetencion, mvarExpuesto * FactordeDeRetencion, mvarP0, mvarP1)
    End Function

    ''' <summary>
    ''' Se asume que si O y 1 la prob de ano y la prob de total son constantes
    ''' </summary>
    ''' <param name="FactorDeRetencion"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SacaTotal(ByVal FactorDeRetencion As Double) As PerdidaIndividual
        ' A factor of zero or below would divide by zero, so a null loss is returned instead.
        If FactorDeRetencion > 0 Then
            Return New PerdidaIndividual(mvarEsperanza / FactorDeRetencion, mvarSigma / FactorDeRetencion, mvarExpuesto / FactorDeRetencion, mvarP0, mvarP1)
        Else
            Return PerdidaIndividual.Nula
        End If
    End Function

    ''' <summary>
    ''' Convierte la perdida Bruta a neta dados unos criterios del seguro.
    ''' Si el seg tiene retención no afectada permite calcular la esperanza y la desviación estandar, además
    ''' de Obtener como salida, Clase PerdidaIndividual directa, o se puede integrar al constructor, un vector que permita llamar la lista de capas
    ''' para cobrar retención por cada capa
    ''' Con el obj sola permite saber la perdida y su esperanza y varianza y desviación estandar total
    ''' </summary>
    ''' <param name="Seg"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function BrutaANeta(ByVal Seg As CondicionesDeSeguro) As PerdidaIndividual
        'Si el seg tiene retención no afectada permite calcular la esperanza y la desviación estandar, además
        'Y calcula a su vez la Esperanza Condicional y Desviación Condicional
        '
        'http://www.maa.org/programs/faculty-and-departments/course-communities-cc/case-studies/linear-model-insurance/researchers/errors-as-gamma-distributed-random-variables
        'http://www.maa.org/programs/faculty-and-departments/course-communities-cc/case-studies/linear-model-insurance/researchers/gamma-estimation
        '- http://ba.stat.cmu.edu/journal/2002/vol0...b/paper1.pdf TRATARA DE MODELAR LAS BETAS BAJAS DE LOS SINIESTROS GRAVES.

        Dim Coa, Ded, Ret As Double 'Son las %ges de la condición
        ' Inside this method, the locals P0 and P1 hide the properties of the same names. Here
        ' they are the coinsurance and retention fractions, not the zero-loss and total-loss
        ' probabilities.
        Dim lMax, lmin, R1, R2, Esp, Sig, P0L, P1L, aAlfa, aBeta, EmF, EmT, EM As Double
        Dim lIgnoralEsperanza, lAlfa, lBeta, laux, lvar, vaux3, vaux2, vaux1, P0, P1, lEApP, lEApT, lVpA, lVpB As Double
        Dim EsperanzaP, SigmaP, EApP As Double

        If ValorExpuesto <= 0 Or Esperanza <= 0 Then Return Nula()
        R2 = Min(Seg.Limite / mvarExpuesto, 1)
        ' Relative deductible: a percentage of the insurable amount, over the exposure. For
        ' example, Deducible 2, Asegurable 1000 and exposure 500 give R1 = 0.02 * 1000 / 500 =
        ' 0.04.
        R1 = Seg.Deducible / 100 * Seg.Asegurable / mvarExpuesto
        P1 = Seg.Retencion / 100
        P0 = Seg.Coaseguro / 100

        ' Share kept after coinsurance and retention. For example, Coaseguro 20 and Retencion 50
        ' give Ret = 0.8 * 0.5 = 0.4.
        Ret = (1 - P0) * P1 ' Si la prob de 1 ilimitada, entonces puede valer alfa*beta. Si alfa*beta es una buena medida de la esperanza de una muestra, es una buena medida
        ' de la esperanza de la beta, se obtiene así? simple.
        If R2 = 1 And R1 = 0 Then Return SacaRetenida(Ret)

        ' Relative means within Epsilon of 0 or 1 skip the beta fit, which needs a mean strictly
        ' inside (0, 1).
        EApP = EsperanzaRelativa
        If EApP < Epsilon Then Return New PerdidaIndividual(0, 0, ValorExpuesto * (R2 - R1) * Ret, 1, 0)
        If EApP > 1 - Epsilon Then Return New PerdidaIndividual(ValorExpuesto * (R2 - R1) * Ret, 0, ValorExpuesto * (R2 - R1) * Ret, 0, 1)

        'Si la prob de 1 <1, entonces hay que ajustar
        lEApP = ValorExpuesto * (R2 - R1) * Ret ' las prob si son 1 son constantes
        ' lEApP is the exposure of the layer from R1 to R2 scaled by Ret, and every branch below
        ' returns it as the exposure. For example, exposure 1000, R1 0.1, R2 0.6 and Ret 0.4 give
        ' 200. With zero sigma the loss sits at one relative point, so the payment is zero, the
        ' full layer, or the part above R1.
        If mvarSigma = 0 Then
            'ERReor 18-05-2012 No recuerdo en qué caso, pero se me llenó de pequeños 'e-16 la cosa, lo cambiaré así.
            lEApT = mvarEsperanza / mvarExpuesto
            lVpB = 0
            If lEApT <= R1 Then
                Return New PerdidaIndividual(0, 0, lEApP, 1, 0)
            ElseIf lEApT >= R2 Then
                Return New PerdidaIndividual(lEApP, 0, lEApP, 0, 1)
            Else
                ' For example, relative loss 0.3, R1 0.1, exposure 1000 and Ret 0.4 give EmF =
                ' 1000 * 0.2 * 0.4 = 80.
                EmF = ValorExpuesto * (lEApT - R1) * Ret

                Return New PerdidaIndividual(EmF, 0, lEApP, 0, 0)
            End If
        Else
            '1) Obtener A y B de una beta. La esperanza relativa corresponde a Alfa/(alfa+beta) y la desviacion estandar es sqrt(Alfa*Beta/((Alfa+Beta)^2*(Alfa+Beta+1)))
            'Se debe trabajar con EsperandazaRelat y SigmaRelat, ahora se debe calcular la integrado hasta (1-P0-P1) sciendo (1-P0-P1) el 100% de coa bajo
            'una condicion de retencion. la P0 se queda igual con la probilidad de tener cero perdida, y la P1 se queda igual con la prob de totalidad

            ObtenerAyBdeBeta(mvarEsperanza / mvarExpuesto, mvarSigma / mvarExpuesto, EsperanzaP, SigmaP)
            ' After this call, EsperanzaP and SigmaP hold the alpha and beta of the fitted beta,
            ' not a mean and a deviation. Every later formula reads them that way.
            If EsperanzaP <= 0 Or SigmaP <= 0 Then Throw New Exception("No se puede ajustar una beta a la esperanza y la desviación relativas")

            'Hay montos máximos conocidos, a saber los pcas el asegurable y Los PCPS (por ello no se usa generalerror en tales casos), por ello
            'Como los CDS tienen montos mínimos reales conocidos que además son CONDICIONES FUERTES DE SEGURO, entonces
            'Lo que ocurre es que。。。 hay grandes amenazas que inician con una cola de graves conocida. A 

            vaux3 = GAMMLN(EsperanzaP + SigmaP) - GAMMLN(EsperanzaP + 1) - GAMMLN(SigmaP)
            ' The log-gamma terms build the factors 1/(a*B(a,b)) in vaux3 and 1/((a+1)*B(a+1,b))
            ' in vaux2, with EsperanzaP as alpha and SigmaP as beta. Subtracting Exp(vaux3 +
            ' a*Log(x) + b*Log(1-x)) from the cumulative beta at x gives the cumulative beta with
            ' alpha+1. Subtracting the vaux2 term from that gives the one with alpha+2. This
            ' avoids further calls to BetaAcumulada.
            vaux2 = Log(EsperanzaP + SigmaP) + vaux3 - Log(EsperanzaP + 1)
            P0L = BetaAcumulada(EsperanzaP, SigmaP, R1)

            ' With R1 = 0, Log(R1) cannot be taken. Every truncated moment below zero is the
            ' cumulative value itself, so lVpA and lVpB just copy P0L.
            If R1 > 0 Then
                lVpA = P0L - Exp(vaux3 + EsperanzaP * Log(R1) + SigmaP * Log(1 - R1))
                ' Rounding in the subtraction can push the recurrence result below zero. The same
                ' value is then taken straight from BetaAcumulada with alpha+1, and below with
                ' alpha+2.
                If lVpA < 0 Then lVpA = BetaAcumulada(EsperanzaP + 1, SigmaP, R1)
                lVpB = lVpA - Exp(vaux2 + (EsperanzaP + 1) * Log(R1) + SigmaP * Log(1 - R1))
                If lVpB < 0 Then lVpB = BetaAcumulada(EsperanzaP + 2, SigmaP, R1)
            Else
                lVpA = P0L
                lVpB = lVpA
            End If

            vaux1 = BetaAcumulada(EsperanzaP, SigmaP, R2)
            ' With R2 = 1, Log(1 - R2) cannot be taken, so the upper values copy the plain
            ' cumulative beta.
            If R2 < 1 Then
                EM = vaux1 - Exp(vaux3 + EsperanzaP * Log(R2) + SigmaP * Log(1 - R2))
                If EM < 0 Then EM = BetaAcumulada(EsperanzaP + 1, SigmaP, R2)
                EmT = EM - Exp(vaux2 + (EsperanzaP + 1) * Log(R2) + SigmaP * Log(1 - R2))
                If EmT < 0 Then EmT = BetaAcumulada(EsperanzaP + 2, SigmaP, R2)
            Else
                EM = vaux1
                EmT = EM
            End If
            ' P0L = PB(A, B, R1) P1L = 1 - PB(A, B, R2)
            laux = (EM - lVpA) * EsperanzaP / (EsperanzaP + SigmaP)
            ' R1 times the probability of landing inside the layer. It is subtracted so that the
            ' layer pays only the part above R1.
            lvar = R1 * (vaux1 - P0L)
            Dim lDisparate As Double = R2 - R1
            ' A loss above R2 pays the full layer width R2 - R1. This term is that width times P(X
            ' > R2).
            lDisparate *= (1 - vaux1)
            ' Partial second moment E[X^2; R1 < X < R2], from a(a+1)/((a+b)(a+b+1)) times the
            ' difference of the alpha+2 cumulatives.
            vaux2 = EsperanzaP * (EsperanzaP + 1) / ((EsperanzaP + SigmaP) * (EsperanzaP + SigmaP + 1)) * (EmT - lVpB) ' E
            ' Relative expected payment of the layer, E[min(max(X - R1, 0), R2 - R1)]. It is
            ' floored at zero so rounding cannot make it negative.
            lIgnoralEsperanza = Max(laux - lvar + lDisparate, 0)
            ' Second moment of the layer payment minus the squared mean. R1*lvar supplies R1^2
            ' times the in-layer probability, and (R2 - R1)*lDisparate supplies the squared width
            ' times the upper tail. The result is floored at zero before Sqrt.
            lBeta = Max(vaux2 - 2 * R1 * laux + R1 * lvar + (R2 - R1) * lDisparate - lIgnoralEsperanza * lIgnoralEsperanza, 0)

            '5) Con A,B y P1, P0 Calcular (usando matrices jacobiianas) esperanza y sigma relativa para la integrada reotrada por reten
            laux = lIgnoralEsperanza
            If laux < Epsilon Then
                Return New PerdidaIndividual(0, 0, lEApP, 1, 0)
            ElseIf laux > 1 - Epsilon Then
                Return New PerdidaIndividual(lEApP, 0, lEApP, 0, 1)
            Else

                '7) Multiplicar por expuesto para obtener la esperanza y por el expuesto al cuadrado para la varianza
                '8) Multiplicar por la media de la bernoulli, para obtener los parametros finales
                lIgnoralEsperanza *= ValorExpuesto * Ret
                ' Back from relative terms: the mean and the standard deviation both scale by
                ' exposure times Ret, because the variance scales by the square of that factor.
                lBeta = Sqrt(lBeta) * ValorExpuesto * Ret
                ' The result keeps P(X <= R1) as its no-payment probability and P(X >= R2) = 1 -
                ' vaux1 as its full-layer probability.
                Return New PerdidaIndividual(lIgnoralEsperanza, lBeta, lEApP, P0L, 1 - vaux1)
            End If
        End If

    End Function

    ''' <summary>
    ''' Limita la desviación estandar a la máxima integrable para la esperanza y el expuesto dados.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub AjustaIntegrabilidadNueva()
        ' A quantity confined to [0, exposure] with mean m has variance at most m(exposure - m).
        ' The factor 0.95 keeps sigma strictly below that bound. For example, m = 20 and exposure
        ' 100 cap sigma at Sqrt(1520), about 39. If the mean exceeds the exposure, Sqrt gives NaN,
        ' the comparison is false and sigma is left unchanged.
        Dim lSigmaMax As Double = Sqrt(0.95 * mvarEsperanza * (mvarExpuesto - mvarEsperanza))
        If mvarSigma > lSigmaMax Then mvarSigma = lSigmaMax
    End Sub

    ''' <summary>
    ''' Obtiene los parámetros A y B de la beta ficticia, descontando P0 y P1.
    ''' </summary>
    ''' <param name="a1">Alfa de la beta</param>
    ''' <param name="b1">Beta de la beta</param>
    ''' <remarks>Si no se puede construir la beta, ambos quedan en cero</remarks>
    Public Sub ObtenerABFicticia(ByRef a1 As Double, ByRef b1 As Double)
        Dim lProbCentral, lMomento2Cond, lMomento2, lEspCond, lVarCond As Double
        If mvarExpuesto <= 0 Or mvarEsperanza <= 0 Then
            a1 = 0
            b1 = 0
        ElseIf P0 > 1 - Epsilon Then
            a1 = 0
            b1 = 0
        Else
            ' The total-loss mass alone contributes P1 to the relative mean, so a smaller relative
            ' mean cannot come from this mixture.
            If EsperanzaRelativa < P1 Then Throw New Exception("Algo malo en la ficticia")
            lProbCentral = 1 - P0 - P1
            If lProbCentral <= 0 Then Throw New Exception("Algo malo en la ficticia")
            lMomento2 = VarianzaRelativa + EsperanzaRelativa ^ 2
            ' The loss is a mixture: zero with probability P0, full exposure with P1, and a beta
            ' on (0, 1) with weight 1 - P0 - P1. If the second moment is at most the part
            ' explained by the two point masses, the conditional variance would be zero or
            ' negative and no beta exists, so both parameters stay zero.
            If lMomento2 <= P1 + (EsperanzaRelativa - P1) ^ 2 / lProbCentral Then
                If DesviacionEstandar > 0 Then
                    a1 = 0
                    b1 = 0
                Else
                    a1 = 0
                    b1 = 0
                End If
            Else
                ' Conditional moments of the beta part. For example, relative mean 0.3, relative
                ' sigma 0.3, P0 0.2 and P1 0.1 give weight 0.7 and conditional mean 0.2/0.7 =
                ' 0.286. They also give conditional second moment (0.18 - 0.1)/0.7 = 0.114,
                ' variance 0.033 and sigma 0.181.
                lEspCond = (EsperanzaRelativa - mvarP1) / lProbCentral
                lMomento2Cond = (lMomento2 - mvarP1) / lProbCentral
                lVarCond = lMomento2Cond - lEspCond * lEspCond
                ObtenerAyBdeBeta(lEspCond, Sqrt(lVarCond), a1, b1)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Probabilidad de que la perdida exceda un monto dado en pesos.
    ''' </summary>
    ''' <param name="ValorEnPesos"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ProbExcedencia(ByVal ValorEnPesos As Double) As Double
        Dim lAlfa, lBeta, lRelativo As Double
        If mvarExpuesto <= 0 Then
            Return 0
        ElseIf mvarEsperanza <= 0 Then
            Return 0
        ElseIf CoeficienteDeVariacion < 0.0001 Then
            If ValorEnPesos < mvarEsperanza Then
                Return 1
            Else
                Return 0
            End If
        Else
            ObtenerABFicticia(lAlfa, lBeta)
            lRelativo = ValorEnPesos / mvarExpuesto
            If lRelativo >= 1 Then
                Return 0
            ElseIf lAlfa = 0 And lBeta = 0 Then
                Return 0
            Else
                ' P(L > v) = 1 - [P0 + (1 - P0 - P1) * I(v/exposure)]. The P1 mass sits at full
                ' exposure, which is why relative values of 1 or more return 0 above.
                Return 1 - (mvarP0 + (1 - mvarP0 - mvarP1) * BetaAcumulada(lAlfa, lBeta, lRelativo))
            End If
        End If
    End Function


    ''' <summary>
    ''' Aplica la versión de capas al ponderado de beta, observándose lo ponderados de capas en 
    ''' versión ponderada.
    ''' </summary>
    ''' <param name="CabPol"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function AplicaCapasViejo(ByVal CabPol As CabezaPoliza, ByRef EsperanzasPorCapa() As Double) As PerdidaIndividualMultiple
        ' The arrays have NumCapas + 1 slots. Slot 0 is the base limit and is never filled with a
        ' layer value.
        ReDim EsperanzasPorCapa(CabPol.NumCapas)
        Dim lAu, lAlfa, lBeta, lpca As Double
        Dim laLlamar As PerdidaIndividualMultiple
        '1 Obtener la esperanza Relativa, la desviación standar relativa y extraer A y B
        '2 Ordenar los límites relativos, de acuerdo al límite relativo. darle al último Min(Esp+Sigma,1)
        'calcular los Coa y Ret a cada capa. Ordenar
        '3 Por cada capa, obtener el expuesto de la capa,  
        '   Las ponderaciones realizadas tienen en cuenta la esperanza y varianza ajenas a P0 (para obtener el ponderado)
        'Recuerde que PI debe enviar la w1 (expuesto) la prob de totalidad la de ano, además en menos están los pcas que hacen inexacta la fun ponde
        'Por que las funciones se obtuvieron de manera empírica
        Dim lEEPC, lPA, lW, lx, lxx1, lxx2, lxx3, lyy1, lyy2, lyy3, lzz1, lzz2, EsP1, EsP2, ParP, ProbA As Double
        Dim i, j, NumCapas As Integer
        Dim W() As Double
        Dim mPri, mVar As Double
        Dim main As PerdidaIndividual
        Dim auxi As Capa
        Dim aux As CondicionesDeSeguro

        Dim mHum, mRet, mPriA(), mVarA, mPrib(), mVarb, mIniR() As Double, aux1, aux2, aux3, aux4, aux5, aux6, aux7, aux8 As Double


        If Esperanza = 0 Or ValorExpuesto = 0 Then Return New PerdidaIndividualMultiple
        aux6 = 0 ' Acumula la suma producto (Expuesto cola inferior capa*cola superior P1 Total) esto funciona pues se tomó a la largo el Criterio DE PRIMAS
        aux7 = 0 ' Acumula la suma producto (Expuesto cola central capa*cola superior P1 Total) esto funciona pues se tomó a la largo el Criterio DE PRIMAS
        aux1 = Esperanza / mvarExpuesto
        aux5 = mvarSigma / mvarExpuesto
        ObtenerAyBdeBeta(aux1, aux5, lAlfa, lBeta)
        ProbA = lAlfa + 1
        aux2 = 0 'Esperanza E1
        aux3 = 0 'Esperanza E2
        aux4 = 0 'Varianza Y1
        aux5 = 0 'varianza Y2
        ReDim mPrib(CabPol.NumCapas)
        ReDim mPriA(CabPol.NumCapas)
        ReDim mIniR(CabPol.NumCapas)
        NumCapas = CabPol.NumCapas
        ' Relative limits are capped at 1. NumCapas is cut to the first layer that reaches the
        ' exposure, so higher layers never enter the sums.
        For i = 0 To CabPol.NumCapas
            mPrib(i) = CabPol.Capas(i).Limite / mvarExpuesto
            If mPrib(i) >= 1 Then
                mPrib(i) = 1
                NumCapas = i
                Exit For
            End If
        Next
        'Con la lAlfa hay que si la lAlfa existe... Pues si es vacio hay que sacar la w1 como diferencia de la última
        ' la de 100% está clara, por eso hay que ejecutarlo con una beta.
        'como sale toda de 100% entonces todo sale debido a la retención y no debido a la Z desde el 100% hasta el 80%
        'Se acabaron las ficticias, se debe puede sacar las ficticias en este sentido, pero.... para hacerlo se necesitan más que esto, 
        'Estoy en la parte donde primero debe concluir normal y luego abordar esto. En este sentido todo existe sin necesidad de aforismito alguno.
        For i = 1 To NumCapas
            ' mIniR is the share not coinsured. mPriA is that share also times the retention, so
            ' it is the retained weight of the layer.
            mIniR(i) = 1 - CabPol.Capas(i).Coaseguro / 100
            mPriA(i) = CabPol.Capas(i).Retencion / 100 * mIniR(i)
            aux = New CondicionesDeSeguro(mvarExpuesto, CabPol.Capas(i).Limite, CabPol.Capas(i - 1).Limite / mvarExpuesto * 100, 0, 100, False)
            main = BrutaANeta(aux)
            aux6 += main.mvarExpuesto * mPriA(i)
            aux7 += main.mvarExpuesto * mIniR(i)
            lPA = main.mvarEsperanza * mPriA(i) * (1 - mvarP0 - mvarP1)
            EsperanzasPorCapa(i) = lPA
            aux2 += lPA
            aux3 += main.mvarEsperanza * mIniR(i) * (1 - mvarP0 - mvarP1)
            lEEPC = (main.mvarSigma ^ 2 + main.mvarEsperanza ^ 2)
            aux4 += lEEPC * mPriA(i) ^ 2 * (1 - mvarP0 - mvarP1) 'A Lo el PAGO DE LOS PRIMAS
            aux5 += lEEPC * mIniR(i) ^ 2 * (1 - mvarP0 - mvarP1) 'A Lo el PAGO DE LOS PRIMAS
        Next
        For i = 1 To NumCapas - 1
            lPA = mPrib(i) - mPrib(i - 1)
            For j = i + 1 To NumCapas
                lpca = mPrib(j) - mPrib(j - 1)
                ' Cross moment of layers i < j. Whenever the loss reaches layer j, layer i is paid
                ' in full (width lPA). This term is lPA times E[X] over layer j, using alpha+1 and
                ' the mean aux1.
                lx = lPA * aux1 * (BetaAcumulada(ProbA, lBeta, mPrib(j)) - _
                                   BetaAcumulada(ProbA, lBeta, mPrib(j - 1)))
                lxx2 = lPA * mPrib(j - 1) * (BetaAcumulada(lAlfa, lBeta, mPrib(j)) - _
                                             BetaAcumulada(lAlfa, lBeta, mPrib(j - 1)))
                lyy3 = lPA * lpca * (1 - BetaAcumulada(lAlfa, lBeta, mPrib(j)))
                ' The partial mean, minus the lower limit times the in-layer probability, plus the
                ' full width of j times the upper tail, gives E[Li*Lj] in relative terms. The
                ' product with exposure squared converts it back to money.
                lzz1 = (lx - lxx2 + lyy3) * mvarExpuesto ^ 2

                aux4 += 2 * mPriA(i) * mPriA(j) * lzz1 * (1 - mvarP0 - mvarP1) 'A Lo el PAGO DE LOS PRIMAS
                aux5 += 2 * mIniR(i) * mIniR(j) * lzz1 * (1 - mvarP0 - mvarP1) 'A Lo el PAGO DE LOS PRIMAS
            Next
        Next
        ' The variance is floored at 1e-10 so that Sqrt always receives a positive number.
        mVar = aux4 - aux2 ^ 2
        If mVar < 0.0000000001 Then mVar = 0.0000000001
        mVarA = aux5 - aux3 ^ 2
        If mVarA < 0.0000000001 Then mVarA = 0.0000000001

        'Hay que agregar la probabilidad de 0 y la de total, si existen capas con máximos 0
        'Y o los produzco en capas pequeñas o produc en la última?
        Dim auxP0 As Double
        If CabPol.Capas(0).Limite = 0 Then
            auxP0 = mvarP0
            ' Result P1: the beta tail above the top limit, weighted by 1 - P0 only when the base
            ' limit is zero.
            EsP2 = (1 - BetaAcumulada(lAlfa, lBeta, CabPol.Capas(CabPol.NumCapas).Limite / mvarExpuesto)) * (1 - mvarP0)
        Else
            auxP0 = BetaAcumulada(lAlfa, lBeta, CabPol.Capas(0).Limite / mvarExpuesto)
            EsP2 = 1 - BetaAcumulada(lAlfa, lBeta, CabPol.Capas(CabPol.NumCapas).Limite / mvarExpuesto)
        End If
        laLlamar = New PerdidaIndividualMultiple
        laLlamar.mvarRetenida = New PerdidaIndividual(aux2, Sqrt(mVar), aux6, auxP0, EsP2)
        laLlamar.mvarTotal = New PerdidaIndividual(aux3, Sqrt(mVarA), aux7, auxP0, EsP2)
        laLlamar.mvarHumana = New PerdidaIndividual
        Return laLlamar
    End Function

    ''' <summary>
    ''' Obtiene la esperanza, varianza y Covarianza de multiples perdidas Normalizadas, saliendo como una sola.
    ''' Por lo mismo, la exposición debe ser equivalente a la de una en normalizado, osea 1 (Con esto se 
    ''' espera obtener la covarianza de diferentes arreglos de propiedad que comparten por igual el riesgo).
    ''' </summary>
    ''' <param name="CabPol">La Cabeza de Póliza de la que emana cada Perdida Individual</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function AplicaCapas(ByVal CabPol As CabezaPoliza, ByRef EsperanzaCapa() As Double) As PerdidaIndividual
        ReDim EsperanzaCapa(CabPol.NumCapas)
        'Bajo Ponderación de Pago de primas esto está bien, pero bajo oferta y demanda esto no, pues no
        'entienden que no se saleidno nunca de la capa de la misma amenaza, pues esta siempre existe pues
        'la capa debe colocarse en el monto conveniente, es decir asumiendose que la cola lower capa sería 
        '1-P0-P1
        'Además es importante saber que este pricing fue diseñado bajo anteriores expuestos. Calcularlo musho antes y 
        'extrapolarlo es extremadamente desastroso, sólo pruebas estadisticas y en el tiempo podrán explicar
        'qué se puede sacar de esto
        '1) Sacaría los montos equivalentes, calculado la pérdida esperada y varianza de las perdidas individuales en la cabeza poliza equivalente
        'Si es una capa, lo saca directo usando beta ponderados debido a la retención, no directamente como en caso de una Capa
        'Esto es muy fácil, simplemente saquen la Beta pcndas de la condición de seguro raíz, multipliquen por el expuesto
        Dim lRat, lCot, lRP, lRC As Double
        Dim lbase As PerdidaIndividual
        Dim CondP, CondT, analizado, xx1, xx2, xx3, xx4 As Double
        Dim mPonPri(), aux1, aux2, aux3, aux4, aux6 As Double
        Dim CabEq As CabezaPoliza
        '2) Sacaría los montos que cubriría la capa en las perdidas individuales.
        '   no Lo hace, puesto que si la retención si sube muy rápido, cubre todo
        '   ya que se está trabajando llegando a 1 con el DLPD,   
        If Esperanza = 0 Or ValorExpuesto = 0 Then Return PerdidaIndividual.Nula

        ReDim mPonPri(CabPol.NumCapas)
        CabEq = New CabezaPoliza(TiposPoliza.Generica, "TEMPORAL", False)

        For i As Integer = 1 To CabPol.NumCapas
            ' Weight of the layer: retention times the part not coinsured, both given as
            ' percentages.
            mPonPri(i) = CabPol.Capas(i).Retencion / 100 * (1 - CabPol.Capas(i).Coaseguro / 100)
            ' The equivalent policy copies the layers up to the first one that reaches the
            ' exposure. That layer is cut at the exposure and the rest are dropped.
            If CabPol.Capas(i).Limite >= mvarExpuesto Then
                Dim cap As New Capa
                cap.Llena(mvarExpuesto, CabPol.Capas(i).Retencion, CabPol.Capas(i).Coaseguro, 0)
                CabEq.AgregaCapa(cap)
                Exit For
            Else
                Dim cap As New Capa
                cap.Llena(CabPol.Capas(i).Limite, CabPol.Capas(i).Retencion, CabPol.Capas(i).Coaseguro, 0)
                CabEq.AgregaCapa(cap)
            End If
        Next
        '3) Saca la Esperanza y la Varianza BAJO EL CRITERIO DE LAS PRIMAS, no entendemos bajo que otro criterio se puede sacar
        '   Estas simplemente se hacen como una sumatoria bajo ponderaciones de propiedad (Relación de Exposición a Beta o Prob
        'Trabajando con Beta, simplemente hay que multiplicar la Prob dela beta sacada con las perdidas obtenidas
        'al probar antes con esto se obtuvo relacionando las perdidas esperadas y la siniestralidad esperada de la capa
        'obtenida en + de 30, 40 amenazas emuladas.
        'Existen las primas, que son las pasadas reales, y el del monto expuesto no tiene nada de real.
        If EsperanzaRelativa > 0.99999 Then Return PerdidaIndividual.Total(CabEq.ValorIndemnizableARetencionDePoliza)

        If DesviacionEstandar <= 0 Then 'Esto quiere decir que la perdida es cte
            Dim ER = CabEq.BrutaANeta(Esperanza, QuienPaga.Entidad)
            Return New PerdidaIndividual(ER, 0, CabEq.ValorIndemnizableARetencionDePoliza, 0, 0)
        Else
            Dim lAlfa As Double = 0, lBeta As Double = 0
            ObtenerABFicticia(lAlfa, lBeta)
            ' With no beta to fit, the result is a certain zero over the retained indemnifiable
            ' amount.
            If lAlfa = 0 And lBeta = 0 Then Return New PerdidaIndividual(0, 0, CabEq.ValorIndemnizableARetencionDePoliza, 1, 0)
            ' lB is the conditional beta written as a unit-exposure loss with no point masses. The
            ' P0 and P1 of this object are added back per layer below.
            Dim aux7 = lAlfa / (lAlfa + lBeta)
            aux3 = Sqrt(lAlfa * lBeta / (lAlfa + lBeta) ^ 2 / (lAlfa + lBeta + 1))
            Dim lB As New PerdidaIndividual(aux7, aux3, 1, 0, 0)
            'Esta de acá sería el perdida individual, y el AxLb aja el expuesto y divide por la esperanza para que se convierta de nuevo a la unidad.
            'Tendría que calcularse lab.P0 y P1 primero para luego usarlo bajo retención del 100% y aumentarla adecuadamente.
            Dim ProbanoRen, aux5, ProbTotalRen As Double
            aux2 = 0
            aux4 = 0
            aux5 = 0
            For i As Integer = 1 To CabEq.NumCapas
                Dim inInt As Double
                Dim supCapa, infCapa As Double
                Dim aux As PerdidaIndividual
                ' infCapa is kept in percent and supCapa as a fraction. inInt divides infCapa by
                ' 100 to get the width in the same units.
                infCapa = CabEq.Capas(i - 1).Limite / mvarExpuesto * 100
                supCapa = CabEq.Capas(i).Limite / mvarExpuesto
                Dim cds = New CondicionesDeSeguro(1, supCapa, infCapa, 0, 100, False)
                aux = lB.BrutaANeta(cds)
                inInt = supCapa - infCapa / 100
                ' Layer mean in money. The beta part pays aux.Esperanza with weight 1 - P0 - P1,
                ' and a total loss (weight P1) fills the whole width inInt. For example, P0 0.2,
                ' P1 0.1, beta layer mean 0.05, width 0.3 and exposure 1000 give (0.7*0.05 +
                ' 0.1*0.3) * 1000 = 65.
                aux7 = ((1 - mvarP0 - mvarP1) * aux.Esperanza + mvarP1 * inInt) * mvarExpuesto
                ' Second moment built the same way: the beta second moment with weight 1 - P0 -
                ' P1, plus the squared width with weight P1, times exposure squared.
                aux3 = ((1 - mvarP0 - mvarP1) * (aux.Varianza + aux.Esperanza ^ 2) + mvarP1 * inInt * inInt) _
                    * mvarExpuesto ^ 2
                EsperanzaCapa(i) = aux7 * mPonPri(i)
                aux2 += aux7 * mPonPri(i)
                ' The cross term pairs this layer's weighted mean with aux5, the weighted widths
                ' of all lower layers, counting those as full whenever this one pays. aux5 is
                ' updated after use, so it never includes the current layer.
                aux4 += aux3 * mPonPri(i) ^ 2 + 2 * aux5 * mPonPri(i) * aux7
                aux5 += CabEq.AnchoCapa(i) * mPonPri(i)
            Next
            ' Clamped at zero so that Sqrt never receives a negative number.
            aux6 = Max(aux4 - aux2 ^ 2, 0)

            'Cola Humana
            'aux1 Corresponde a la bruta multiplicada por la beta, despejando la bruta deberiamos ver cual es la neta.
            aux1 = CabEq.Capas(CabEq.NumCapas).Limite
            ' Result P1: the probability of exceeding the top limit of the equivalent policy.
            aux7 = ProbExcedencia(aux1)

            aux1 = CabEq.PBrutaCritica
            ' Result P0: the probability of not exceeding PBrutaCritica.
            aux3 = (1 - ProbExcedencia(aux1))
            Return New PerdidaIndividual(aux2, Sqrt(aux6), aux5, aux3, aux7)

            'Hay un problema muy gordo
            'cuando se corre un solo pca, se sabe que una nota sube si su prob de excedencia aumenta, y
            'por lo T decrece. por ello el criterio de corrección se hace diferencial.
            'dependiendo de cuanto gane o pierda de prime

            'Por el riesgo de crédito no basta con las sumas para coger los máximos, se debe coger el máximo posible
            'En realidad lo cierto es que P1 no se sume, y por lo tanto si existe dos asegurados uno Xa y uno Xb
            'El valor asegurado máximo no se suma, es así porque cada uno tendría un P1, y ambos P1 no pueden sumarse!

        End If



    End Function
    Public Function AplicaCapasMultiple(ByVal CabPol As CabezaPoliza, ByRef EsperanzaCapa() As Double) As PerdidaIndividualMultiple
        'Bajo Ponderación de Pago de primas esto está bien, pero bajo oferta y demanda esto no, pues no
        'entienden que no se saleidno nunca de la capa de la misma amenaza, pues esta siempre existe pues
        'la capa debe colocarse en el monto conveniente, es decir asumiendose que la cola lower capa sería 
        '1-P0-P1
        'Además es importante saber que este pricing fue diseñado bajo anteriores expuestos. Calcularlo musho antes y 
        'extrapolarlo es extremadamente desastroso, sólo pruebas estadisticas y en el tiempo podrán explicar
        'qué se puede sacar de esto
        '1) Sacaría los montos equivalentes, calculado la pérdida esperada y varianza de las perdidas individuales en la cabeza poliza equivalente
        'Si es una capa, lo saca directo usando beta ponderados debido a la retención, no directamente como en caso de una Capa
        'Esto es muy fácil, simplemente saquen la Beta pcndas de la condición de seguro raíz, multipliquen por el expuesto
        '2) Sacaría los montos que cubriría la capa en las perdidas individuales.
        '   no Lo hace, puesto que si la retención si sube muy rápido, cubre todo
        '   ya que se está trabajando llegando a 1 con el DLPD,   
        '3) Saca la Esperanza y la Varianza BAJO EL CRITERIO DE LAS PRIMAS, no entendemos bajo que otro criterio se puede sacar
        '   Estas simplemente se hacen como una sumatoria bajo ponderaciones de propiedad (Relación de Exposición a Beta o Prob
        'Trabajando con Beta, simplemente hay que multiplicar la Prob dela beta sacada con las perdidas obtenidas
        'al probar antes con esto se obtuvo relacionando las perdidas esperadas y la siniestralidad esperada de la capa
        'obtenida en + de 30, 40 amenazas emuladas.
        'Existen las primas, que son las pasadas reales, y el del monto expuesto no tiene nada de real.
        Dim PerdidaRetenidaC, TotalC As CabezaPoliza
        ' The retained version keeps each layer's own retention. The total version below forces
        ' retention to 100, and its layer means go to a discarded array.
        Dim RetNet1 As New CabezaPoliza(CabPol.Tipo, "Temporal", False)
        For i As Integer = 1 To CabPol.NumCapas
            Dim c1 As New Capa
            c1.Llena(CabPol.Capas(i).Limite, CabPol.Capas(i).Retencion, CabPol.Capas(i).Coaseguro, 0)
            RetNet1.AgregaCapa(c1)
        Next
        Dim RetNet = AplicaCapas(RetNet1, EsperanzaCapa)

        Dim TotNet1 As New CabezaPoliza(CabPol.Tipo, "Temporal", False)
        For i As Integer = 1 To CabPol.NumCapas
            Dim c1 As New Capa
            c1.Llena(CabPol.Capas(i).Limite, 100, CabPol.Capas(i).Coaseguro, 0)
            TotNet1.AgregaCapa(c1)
        Next
        Dim asi(0) As Double
        Dim Totalnet = AplicaCapas(TotNet1, asi)

        ' The argument order is Total, Retenida, Humana. The retained result goes second.
        Dim Mul As New PerdidaIndividualMultiple(Totalnet, RetNet, New PerdidaIndividual)

        Return Mul

    End Function
    ''' <summary>
    ''' Devuelve la perdida relativa de esto. La esperanza relativa, la varianza relativa y el expuesto = 1
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function ToRelative() As PerdidaIndividual
        ' For example, exposure 200, mean 50 and sigma 40 give 0.25, 0.2 and exposure 1.
        Return New PerdidaIndividual(EsperanzaRelativa, SigmaRelativa, 1, mvarP0, mvarP1)
    End Function


    ''' <summary>
    ''' Dadas muchas perdidas, se debe obtener la perdida combinada de todas ellas.
    ''' Como hay cuatro amenazas, se debe encontrar la covariaval que debe ser mayor o igual a la mayor.
    ''' Esto debido a la forma cruzada, que debe calcular las varianzas relativas de cada amenaza.
    ''' </summary>
    ''' <param name="PorAmenaza">Las diferentes perdidas a combinar, cada una de ellas con su expuesto</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CombinaAmenazas(ByVal PorAmenaza() As PerdidaIndividual) As PerdidaIndividual
        Dim NumA, varianzaC, iMaxVar, CovMax, MaxExp As Double
        Dim Rel() As PerdidaIndividual
        Dim i, MaxExpInd As Integer
        ' Arrays are 1-based, so slot 0 is ignored.
        NumA = UBound(PorAmenaza)
        ' With a single threat, the element itself is returned, not a copy.
        If NumA = 1 Then Return PorAmenaza(1)

        '1 Buscar Expuesto Máximo
        '2 Relatizar cada amenaza al máximo expuesto de las amenazas
        '3 Buscar el Máximo CoV y trabajar con el
        MaxExp = 0
        ReDim Rel(NumA)
        For i = 1 To NumA
            MaxExp = Max(MaxExp, PorAmenaza(i).mvarExpuesto)
            Rel(i) = PorAmenaza(i).ToRelative
        Next
        varianzaC = 0
        'Puede que exista que el CoV Max tenga una probabilidad de cero, entonces el CoV ser ía infinita, y la varianza
        'Combinada tendería a infinito (No tiene límite  el aporte con respecto al resto),
        '
        '1) Si Cov es Cero, la Varianza combinada = 0
        '
        iMaxVar = 0
        MaxExpInd = 0
        CovMax = -1.0E+20
        For i = 1 To NumA
            ' Combined relative mean as 1 - Product(1 - m_i). For example, 0.2 and 0.3 give 0.2 +
            ' 0.3 - 0.06 = 0.44.
            varianzaC = varianzaC + Rel(i).mvarEsperanza - varianzaC * Rel(i).mvarEsperanza
            ' The threat chosen is the one with the largest absolute mean. Its coefficient of
            ' variation sets the combined spread.
            If PorAmenaza(i).mvarEsperanza > CovMax Then
                CovMax = PorAmenaza(i).mvarEsperanza
                MaxExpInd = i
            End If
        Next i
        If MaxExpInd > 0 Then iMaxVar = (PorAmenaza(MaxExpInd).CoeficienteDeVariacion * varianzaC) ^ 2 'Cov
        ' For example, combined relative mean 0.44, chosen coefficient 0.5 and largest exposure
        ' 1000 give mean 440 and sigma 220. P0 and P1 are set to zero.
        Return New PerdidaIndividual(varianzaC * MaxExp, Sqrt(iMaxVar) * MaxExp, MaxExp, 0, 0)
    End Function

End Class

''' <summary>
''' Comprende la Perdida Total, Neta Cola Central y Cola Graves, Así como las Probabilidades Bajas.
''' De este tipo, sólo el retenido, dada su condición estática, su P0=(1-SP)*coa, y si construir una beta pcnda
''' con sus ponderados son representativos, puede obtenerse la prob de excedencia de ciertos montos, que deben
''' ser inferiores a su último capa!
''' </summary>
''' <remarks>
''' </remarks>
<System.Serializable(), System.CLSCompliant(True)> _
Public Class PerdidaIndividualMultiple
    Friend mvarTotal As PerdidaIndividual
    Friend mvarRetenida As PerdidaIndividual
    Friend mvarHumana As PerdidaIndividual

    ''' <summary>
    ''' Ixnicializa las perdidas en Cero
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        mvarTotal = New PerdidaIndividual
        mvarRetenida = New PerdidaIndividual
        mvarHumana = New PerdidaIndividual
    End Sub

    ''' <summary>
    ''' Ojo con esta propiedad, las probabilidades pueden ser diferentes para Bruta, neta y Total.
    ''' </summary>
    ''' <param name="pTotal"></param>
    ''' <param name="pRetenida"></param>
    ''' <param name="pHumana"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal pTotal As PerdidaIndividual, ByVal pRetenida As PerdidaIndividual, ByVal pHumana As PerdidaIndividual)
        mvarTotal = New PerdidaIndividual
        mvarRetenida = New PerdidaIndividual
        mvarHumana = New PerdidaIndividual
        ' Values are copied into fresh objects, so later changes to the arguments do not reach
        ' this instance.
        mvarTotal.IgualaCon(pTotal)
        mvarRetenida.IgualaCon(pRetenida)
        mvarHumana.IgualaCon(pHumana)
    End Sub

    ''' <summary>
    ''' Objeto Perdida Total
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property Total() As PerdidaIndividual
        Get
            Return mvarTotal
        End Get
    End Property

    ''' <summary>
    ''' Objeto Perdida Retenida
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property Retenida() As PerdidaIndividual
        Get
            Return mvarRetenida
        End Get
    End Property
    ''' <summary>
    ''' Objeto Perdida Humana
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property Humana() As PerdidaIndividual
        Get
            Return mvarHumana
        End Get
    End Property

    ''' <summary>
    ''' Crea una pérdida Múltiple Nula.
    ''' Todas las perdidas son nulas.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Shared Function Nula() As PerdidaIndividualMultiple
        Return New PerdidaIndividualMultiple(PerdidaIndividual.Nula, PerdidaIndividual.Nula, PerdidaIndividual.Nula)
    End Function


    ''' <summary>
    ''' Para Sumar dos Perdidas que se asume no son independientes
    ''' </summary>
    ''' <param name="P1"></param>
    ''' <param name="P2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Operator +(ByVal P1 As PerdidaIndividualMultiple, ByVal P2 As PerdidaIndividualMultiple) As PerdidaIndividualMultiple
        Dim pNew As New PerdidaIndividualMultiple
        ' Each component is summed with the PerdidaIndividual rules: means and sigmas add, and P0
        ' and P1 take the minimum.
        pNew.mvarTotal.IgualaCon(P1.mvarTotal + P2.mvarTotal)
        pNew.mvarRetenida.IgualaCon(P1.mvarRetenida + P2.mvarRetenida)
        pNew.mvarHumana.IgualaCon(P1.mvarHumana + P2.mvarHumana)
        Return pNew
    End Operator

    ''' <summary>
    ''' Devuelve la perdida relativa de esto. La esperanza relativa, la varianza relativa y el expuesto = 1
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function ToRelative() As PerdidaIndividualMultiple
        Dim aux As New PerdidaIndividualMultiple
        aux.mvarTotal = mvarTotal.ToRelative
        aux.mvarHumana = mvarHumana.ToRelative
        aux.mvarRetenida = mvarRetenida.ToRelative
        Return aux
    End Function

    ''' <summary>
    ''' Obtiene la Perdida a combinar desde múltiples amenazas independientmente del tipo de amenaza.
    ''' Seria bueno saber cómo r1 y r2 son completamente dependientes, saber como combinar la varianza.
    ''' </summary>
    ''' <param name="PorAmenaza"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CombinaVariasAmenazas(ByVal PorAmenaza() As PerdidaIndividualMultiple) As PerdidaIndividualMultiple
        Dim NumA, varianzaC, iMaxVar, CovMax As Double
        Dim Rel(), RelRet(), RelH() As PerdidaIndividual
        Dim TotC, RetC, HC As PerdidaIndividual
        Dim i As Integer
        NumA = UBound(PorAmenaza)
        ReDim Rel(NumA)
        ReDim RelRet(NumA)
        ReDim RelH(NumA)
        ' Copies are made before combining, so a single-threat result never shares an object with
        ' the input.
        For i = 1 To NumA
            Rel(i) = New PerdidaIndividual
            RelRet(i) = New PerdidaIndividual
            RelH(i) = New PerdidaIndividual
            Rel(i).IgualaCon(PorAmenaza(i).mvarTotal)
            RelRet(i).IgualaCon(PorAmenaza(i).mvarRetenida)
            RelH(i).IgualaCon(PorAmenaza(i).mvarHumana)
        Next i
        TotC = PerdidaIndividual.CombinaAmenazas(Rel)
        RetC = PerdidaIndividual.CombinaAmenazas(RelRet)
        HC = PerdidaIndividual.CombinaAmenazas(RelH)
        Return New PerdidaIndividualMultiple(TotC, RetC, HC)
    End Function

End Class
