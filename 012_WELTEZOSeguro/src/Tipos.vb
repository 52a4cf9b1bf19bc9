<Serializable(), CLSCompliant (True)> _
Public Class CabezaPoliza

    Private mvarCumulo As Boolean       'Cumulos: si o no
    Private mvarNumEdificios As Integer = 0
    Private mvarEdificioInicial As Integer = -1
    Private mvarTipo As TiposPoliza
    Private mvarFechaInicio As Date     'Comienzo del seguro
    Private mvarFechaFin As Date        'Fin del seguro
    Private mvarClave As String = ""
    Private mvarAsegurable As Double = 0
    ''' <summary>
    ''' Index 0 is the base of the stack and only its Limite is used, which stays 0. Coverage layers
    ''' run from 1 to NumCapas. Each Limite is the cumulative upper bound of its layer, not its
    ''' width.
    ''' </summary>
    Private mvarCapas() As Capa

    Public Function SuperClon() As CabezaPoliza
        Return CopiaProfunda.CopiaProfunda.SuperClon(Me)
    End Function
    Public Sub EscribeBinario(ByVal bw As IO.BinaryWriter)
        bw.Write(mvarCumulo)
        bw.Write(mvarNumEdificios)
        bw.Write(mvarEdificioInicial)
        ' The type is written as a single byte, so TiposPoliza values must fit in 0..255 and keep
        ' their numbers for stored data to read back.
        bw.Write(CByte(mvarTipo))
        bw.Write(Herramientas.CHerramientas.FechaToString(mvarFechaInicio))
        bw.Write(Herramientas.CHerramientas.FechaToString(mvarFechaFin))
        bw.Write(mvarClave)
        bw.Write(mvarAsegurable)
        ' Only layers 1..NumCapas are written. The base is not stored, and LeeBinario restores it
        ' as an all-zero Capa. The field order here must match LeeBinario exactly.
        bw.Write(NumCapas)
        For indice As Integer = 1 To NumCapas
            mvarCapas(indice).EscribeBinario(bw)
        Next
    End Sub
    Public Shared Function LeeBinario(ByVal br As IO.BinaryReader) As CabezaPoliza
        Dim talla As Integer
        ' These arguments are placeholders. Every field, including the layer array, is overwritten
        ' from the stream below.
        Dim Tmp As CabezaPoliza = New CabezaPoliza(TiposPoliza.Independientes, "", False)
        Tmp.mvarCumulo = br.ReadBoolean()
        Tmp.mvarNumEdificios = br.ReadInt32()
        Tmp.mvarEdificioInicial = br.ReadInt32()
        Tmp.mvarTipo = CType(br.ReadByte(), TiposPoliza)
        Tmp.mvarFechaInicio = Herramientas.CHerramientas.StringToDate(br.ReadString())
        Tmp.mvarFechaFin = Herramientas.CHerramientas.StringToDate(br.ReadString())
        Tmp.mvarClave = br.ReadString()
        Tmp.mvarAsegurable = br.ReadDouble()
        talla = br.ReadInt32()
        ' ReDim to talla gives talla layers plus a zero base at index 0. A talla of 0 leaves only
        ' the base.
        ReDim Tmp.mvarCapas(talla)
        For indice As Integer = 1 To talla
            Tmp.mvarCapas(indice) = Capa.LeeBinario(br)
        Next
        Return Tmp
    End Function

    Public Sub New(ByVal tipo As TiposPoliza, ByVal clave As String, ByVal EsCumulo As Boolean)
        mvarTipo = tipo
        If tipo = TiposPoliza.Independientes Then
            ' Independientes start with one coverage layer at index 1. The other types start with
            ' just the base, so their NumCapas is 0 until AgregaCapa is called.
            ReDim mvarCapas(1)  '1 capa para el valor de retención y 1 capa de cobertura
        Else
            ReDim mvarCapas(0)
        End If
        ' Capa is a structure, so this writes into the array element itself. The base limit must
        ' be 0 because the first layer is measured from it.
        mvarCapas(0).Limite = 0
        mvarCumulo = EsCumulo
        mvarClave = clave
        mvarAsegurable = CDbl(0)
    End Sub

    ''' <summary>
    ''' Devuelve la clave de la póliza
    ''' </summary>
    ''' <returns>String</returns>
    Public ReadOnly Property Clave() As String
        Get
            Return mvarClave
        End Get
    End Property
    ''' <summary>
    ''' Devuelve si la póliza es o no un cúmulo
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public ReadOnly Property EsCumulo() As Boolean
        Get
            Return mvarCumulo
        End Get
    End Property
    ''' <summary>
    ''' Establece las fechas de inicio y fin de vigencia de la póliza
    ''' </summary>
    ''' <param name="InicioVigencia">Fecha de inicio</param>
    ''' <param name="FinVigencia">Fecha de fin de vigencia</param>
    Public Sub SetFechas(ByVal InicioVigencia As Date, ByVal FinVigencia As Date)
        mvarFechaInicio = InicioVigencia
        mvarFechaFin = FinVigencia
    End Sub
    ''' <summary>
    ''' Devuelve la fecha de inicio de vigencia de la póliza
    ''' </summary>
    ''' <returns>Date</returns>
    Public ReadOnly Property FechInicio() As Date
        Get
            Return mvarFechaInicio
        End Get
    End Property
    ''' <summary>
    ''' Devuelve la fecha de fin de vigencia de la póliza
    ''' </summary>
    ''' <returns>Date</returns>
    Public ReadOnly Property FechaFin() As Date
        Get
            Return mvarFechaFin
        End Get
    End Property

    ''' <summary>
    ''' Utilizado en la creación de una póliza en el formulario de Entradas al programa
    ''' Cuando se define un conjunto de edificios bajo una misma póliza, el primer edificio
    ''' tiene que definir aqué póliza pertenece, mientras que los demás edificios tienen
    ''' asociados esos ediificios. Esta función informa a la clase de los edificios asociados
    ''' a la póliza.
    ''' </summary>
    ''' <param name="numEdificio">Número del edificio a añadir a la póliza</param>
    ''' <param name="ValorAsegurable">Valor asegurable del edificio que se ha añadido a la póliza</param>
    Public Sub AgregaEdificio(ByVal numEdificio As Integer, ByVal ValorAsegurable As Double)
        ' The first call fixes the starting building and resets the count and the value. Later
        ' calls only add, and their building number is not stored, so the buildings form one
        ' consecutive run.
        If mvarEdificioInicial < 0 Then
            mvarEdificioInicial = numEdificio
            mvarNumEdificios = 1
            mvarAsegurable = ValorAsegurable
        Else
            mvarNumEdificios += 1
            mvarAsegurable += ValorAsegurable
        End If
    End Sub
    ''' <summary>
    ''' Esta función es el contrapunto a «AgregaEdificio()». Si se ha definido una
    ''' póliza que luego se ha borrado, esta función es la encargada de borrar
    ''' los edificios asociados a la póliza.
    ''' </summary>
    ''' <param name="ValorAsegurable">
    ''' Valor asegurable del edificio que se ha eliminado de la póliza
    ''' </param>
    Public Sub EliminaEdificio(ByVal ValorAsegurable As Double)
        If Numedificios < 0 Then
            Exit Sub
        End If
        ' EdificioInicial is kept, so once the count is back to 0 the next AgregaEdificio extends
        ' the old range instead of starting a new one.
        mvarNumEdificios = mvarNumEdificios - 1
        mvarAsegurable = mvarAsegurable - ValorAsegurable
    End Sub
    ''' <summary>
    ''' Esta función devuelve el número de capas que tiene definidos en la propiedad «Cápas».
    ''' </summary>
    ''' <returns>Devuelve un «integer»</returns>
    Public ReadOnly Property NumCapas() As Integer
        Get
            If mvarCapas Is Nothing Then
                Return 0
            Else
                ' UBound rather than Length, because index 0 is the base: an array (0..2) holds
                ' two layers.
                Return UBound(mvarCapas)
            End If
        End Get
    End Property
    ''' <summary>
    ''' Propiedad que informa sobre el tipo de póliza asociada a este cabezal. Los posibles
    ''' valores están definidos en el «Enum» «TiposPoliza»
    ''' </summary>
    ''' <value>Constante definida en el «Enum TiposPoliza»</value>
    Public Property Tipo() As TiposPoliza
        Get
            Return mvarTipo
        End Get
        Set(ByVal newTipo As TiposPoliza)
            mvarTipo = newTipo
        End Set
    End Property
    ''' <summary>
    ''' Devuelve el número de edificios asociados a esta póliza
    ''' </summary>
    ''' <returns>Un «Integer»</returns>
    Public ReadOnly Property Numedificios() As Integer
        Get
            Return mvarNumEdificios
        End Get
    End Property
    ''' <summary>
    ''' Número de edificio en el que comienza el rango de edificios asociados a esta póliza
    ''' </summary>
    ''' <returns>Un «integer»</returns>
    Public ReadOnly Property EdificioInicial() As Integer
        Get
            Return mvarEdificioInicial
        End Get
    End Property
    ''' <summary>
    ''' Número de edificio en el que termina el rango de edificios asociados a esta póliza
    ''' </summary>
    ''' <returns>Un «integer»</returns>
    Public ReadOnly Property EdificioFinal() As Integer
        Get
            ' Starting at 5 with 3 buildings gives 7. Before any building is added it gives -2.
            Return mvarEdificioInicial + mvarNumEdificios - 1
        End Get
    End Property
    ''' <summary>
    ''' Valor indemnizable a la retención de la póliza. En caso de pólizas agrupadas, este
    ''' es el valor indemnizable al asegurador, ya que la retención hay que aplicarla a nivel
    ''' de edificio / contenidos / consecuenciales / convenio / combinado.
    ''' En caso de pólizas independientes, el límite indemnizable a la retención es cero, ya
    ''' que para cada rubro del seguro del edificio se ha establecido una retención y un límite.
    ''' </summary>
    ''' <returns>Un «Double»</returns>
    ''' <remarks>«Valor Indemnizable a la Retención de la Póliza»</remarks>
    Public ReadOnly Property ValorIndemnizableARetencionDePoliza() As Double
        Get
            ' Insurer share of the whole stack up to the top limit. A type not listed here also
            ' returns 0.
            Select Case Tipo
                Case TiposPoliza.Independientes
                    Return CDbl(0)
                Case TiposPoliza.SemiAgrupadas, TiposPoliza.Agrupadas, TiposPoliza.Generica
                    Return BrutaANeta(Me.Capas(Me.NumCapas).Limite, QuienPaga.Asegurador)
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Devuelve el valor asegurable de la póliza
    ''' </summary>
    Public ReadOnly Property ValorAsegurablePoliza() As Double
        Get
            Return Me.mvarAsegurable
        End Get
    End Property
    ''' <summary>
    ''' Propiedad que da el factor que hay que aplicar al valor expuesto al riesgo para
    ''' obtener el valor expuesto al riesgo retenido.
    ''' </summary>
    Public ReadOnly Property FactorRetenidoPoliza() As Double
        Get
            If mvarAsegurable > 0 Then
                ' Capped at 1, and 0 when there is no insured value, so it never divides by zero.
                ' 70 on 1000 gives 0.07; 1500 on 1000 gives 1.
                Return System.Math.Min(ValorIndemnizableARetencionDePoliza / mvarAsegurable, 1)
            Else
                Return CDbl(0)
            End If
        End Get
    End Property
    ''' <summary>
    ''' Devuelve la <paramref name="index"/>-ésima capa de la poliza
    ''' </summary>
    ''' <param name="index">Capa que se quiere extraer de la póliza</param>
    Default Public ReadOnly Property Capas(ByVal index As Integer) As Capa
        Get
            ' An out-of-range index returns an all-zero Capa instead of throwing. The result is a
            ' copy of the structure, so changing it leaves the policy unchanged;
            ' AgregaCapaPorIndice writes a layer back.
            If index < 0 Or index > NumCapas Then
                Exit Property
            End If
            Return mvarCapas(index)
        End Get
    End Property
    ''' <summary>
    ''' Devuelve el ancho de la capa <paramref name="index"/>-ésima
    ''' </summary>
    ''' <param name="index">Número de la capa que se quiere conocer</param>
    Public ReadOnly Property AnchoCapa(ByVal index As Integer) As Double
        Get
            ' Valid for index 1..NumCapas only, because index 0 has no layer below it. Limits 100
            ' and 300 give layer 2 a width of 200.
            Return mvarCapas(index).Limite - mvarCapas(index - 1).Limite
        End Get
    End Property
    ''' <summary>
    ''' Devuelve el ROL (Rate On Line) de la capa <paramref name="indexCapa"/>-ésima
    ''' </summary>
    ''' <param name="indexCapa">Capa de la que se quiere conocer el ROL</param>
    Public ReadOnly Property ROL(ByVal indexCapa As Integer) As Double
        Get
            ' A width of zero or less returns 0 instead of dividing. A premium of 10 on a width of
            ' 200 gives a ROL of 0.05.
            If AnchoCapa(indexCapa) <= 0 Then Return CDbl(0)
            Return Me.Capas(indexCapa).Prima / AnchoCapa(indexCapa)
        End Get
    End Property
    ''' <summary>
    ''' Prima bruta a partir de la cual la póliza da un saldo positivo o nulo para el asegurador
    ''' </summary>
    Public ReadOnly Property PBrutaCritica() As Double
        Get
            Dim Limite As Double

            ' Walks from the top layer down and returns the lower limit of the first layer at
            ' which the insurer's BrutaANeta is 0 or less. Returns 0 when there are no layers or
            ' none qualifies.
            For indice As Integer = NumCapas To 1 Step -1
                Limite = mvarCapas(indice - 1).Limite
                If BrutaANeta(Limite, QuienPaga.Asegurador) <= 0 Then Return Limite
            Next

        End Get
    End Property
    ''' <summary>
    ''' En caso de pólizas agrupadas (cúmulos y seguro combinado) y semiagrupadas, 
    ''' esta llamada elimina la capa <paramref name="indexCapa"/>-ésima
    ''' </summary>
    ''' <param name="indexCapa">Número de capa que se quiere eliminar. El índice número 1 es la cobertura propiamente dicha</param>
    Public Sub EliminaCapa(ByVal indexCapa As Integer)
        Dim nuevasCapas() As Capa
        If indexCapa <= 0 Or indexCapa > NumCapas Then
            Exit Sub
        End If
        ' Creamos un array temporal y pasamos las capas que nos interesan.
        Try
            ' The new array is only assigned to mvarCapas at the end, so an exception inside
            ' leaves the layers as they were.
            ReDim nuevasCapas(NumCapas - 1)
            ' Capas inferiores a la que se va a eliminar
            For indice As Integer = 0 To indexCapa - 1
                nuevasCapas(indice) = mvarCapas(indice)
            Next
            ' En caso de que la capa a eliminar no sea la última, capas superiores a la eliminada
            If indexCapa = NumCapas Then
                ' Removing the top layer just drops it. The new top limit is the one of the layer
                ' below.
                mvarCapas = nuevasCapas
                Exit Sub
            End If
            ' The layer below takes over the removed band, so the stack stays contiguous. Limits
            ' 0, 100, 300, 600 without layer 2 become 0, 300, 600.
            nuevasCapas(indexCapa - 1).Limite = mvarCapas(indexCapa).Limite
            For indice As Integer = indexCapa + 1 To Numcapas
                nuevasCapas(indice - 1) = mvarCapas(indice)
            Next
            ' En el caso en que la capa eliminada sea la cobertura propiamente dicha y el
            ' array que nos queda sea 0..n-1 (si la hay), mantenemos un 0 en el límite de esta
            ' primera capa.
            If indexCapa = 1 Then
                nuevasCapas(0).Limite = CDbl(0)
            End If
            mvarCapas = nuevasCapas
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Esta función añade la <paramref name="newCapa"/> al array de capas y actualiza
    ''' el número de capas activas.
    ''' </summary>
    ''' <param name="newCapa">Capa que se añade al array y que pasa a estar activa.</param>
    Public Sub AgregaCapa(ByVal newCapa As Capa)
        Dim indiceNueva As Integer

        ' The new layer goes on top. Its Limite is not compared with the one below here; Valida
        ' does that.
        indiceNueva = NumCapas + 1
        ReDim Preserve mvarCapas(indiceNueva)
        mvarCapas(indiceNueva) = newCapa
    End Sub
    ''' <summary>
    ''' Esta función inserta la capa <paramref name="capaTmp"/> en el <paramref name="IndiceCapa"/> del array interno
    ''' </summary>
    ''' <param name="IndiceCapa">Lugar del array en el que se escribirá la capa</param>
    ''' <param name="capaTmp">Capa que se almacenará en el lugar indicado en el «IndiceCapa»</param>
    Public Sub AgregaCapaPorIndice(ByVal IndiceCapa As Integer, ByVal capaTmp As Capa)
        ' Does not resize the array, so IndiceCapa must be within 0..NumCapas. Writing index 0
        ' moves the base that the first layer is measured from.
        mvarCapas(IndiceCapa) = capaTmp
    End Sub
    ''' <summary>
    ''' Como los contratos bajo riesgo son contratos de exceso de pérdida, 
    ''' ¿qué pagará cada capa? Introduciendo un valor de prima bruta se 
    ''' obtiene que contribución corresponde a cada capa.
    ''' </summary>
    ''' <param name="nuevaContribucion">Vector con las contribuciones de las capas a la pérdida.</param>
    Public Sub AgregaPrimasPorCapa(ByVal nuevaContribucion() As Double)
        ' Adds to what each layer already holds, so BlanqueaPrimasPorCapa must run first to start
        ' from zero. nuevaContribucion is read from index 1 and needs at least NumCapas + 1
        ' elements.
        For indice As Integer = 1 To NumCapas
            mvarCapas(indice).Prima = mvarCapas(indice).Prima + nuevaContribucion(indice)
        Next
    End Sub
    ''' <summary>
    ''' Cuando se ha creado una nueva póliza en la pestaña de definición
    ''' del contrato de reaseguro (sólo en pólizas agrupadas), la prima
    ''' de cada capa se almacena en el array interno. Esta función borra
    ''' el contenido de ese array interno.
    ''' </summary>
    Public Sub BlanqueaPrimasPorCapa()
        For indice As Integer = 1 To Me.NumCapas
            mvarCapas(indice).Prima = CDbl(0)
        Next
    End Sub
    ''' <summary>
    ''' Función que comprueba que los parámetros que definen un contrato de reaseguro
    ''' están bien definidos. Es una función de comprobación anterior al descenso de carga
    ''' sobre cúmulos / rubros en llamadas posteriores. Esta función se basa en unos determinados
    ''' parámetros que se pueden validar en este entorno.
    ''' </summary>
    Public Function Valida() As Collections.ArrayList
        Dim Salida As New Collections.ArrayList
        Dim sEntrada As Collections.ArrayList
        Dim [error] As String

        ' Independientes are not checked at all and always get an empty list.
        If Me.Tipo = TiposPoliza.Independientes Then
            Return Salida
        End If
        For indice As Integer = 1 To NumCapas
            sEntrada = mvarCapas(indice).ValidaCapa()
            For Each [error] In sEntrada
                Salida.Add([error])
            Next
        Next
        ' Limits must rise strictly from the base upward. Layer 1 is compared with the base, so
        ' its Limite must be above 0.
        For indice As Integer = 1 To NumCapas
            If mvarCapas(indice).Limite <= mvarCapas(indice - 1).Limite Then
                Salida.Add(System.String.Format(My.Resources.Idioma.ElLimiteCapa0EsMenorIgualQueLimiteCapa1, indice, indice - 1))
            End If
        Next
        Return Salida

    End Function
    ''' <summary>
    ''' Transforma una prima bruta en neta, para diferentes agentes.
    ''' </summary>
    ''' <param name="Pbruta">Prima bruta del seguro para la capa.</param>
    ''' <param name="paraQuien"> Permite elegir para quién se calcula
    ''' la prima neta</param>
    ''' <returns>Valor Indemnizable</returns>
    Public Function BrutaANeta(ByVal Pbruta As Double, ByVal paraQuien As QuienPaga) As Double
        ' Splits an amount across the excess-of-loss layers. Layer i covers the band from
        ' Capas(i-1).Limite to Capas(i).Limite, and that band is weighted by the chosen party's
        ' share of layer i. With no layers the amount comes back unchanged.
        Dim parteNeta() As Double
        Dim PrimaNeta As Double
        Dim bruta As Double
        Dim desc As Double
        Dim limiteCapa As Double
        Dim limiteAnt As Double

        If NumCapas <= 0 Then
            Return Pbruta
        End If
        ReDim parteNeta(Me.NumCapas)
        For indice As Integer = 1 To Me.NumCapas
            ' Shares come from percentages 0 to 100 and add up to 1 for each layer: insurer Co,
            ' client (1 - Co)·Ret, reinsurer (1 - Co)·(1 - Ret). With Co 20 and Ret 50 that is
            ' 0.2, 0.4 and 0.4.
            Select Case paraQuien
                Case QuienPaga.Asegurador
                    parteNeta(indice) = Me(indice).Coaseguro / 100
                Case QuienPaga.Cliente
                    parteNeta(indice) = (1.0# - Me(indice).Coaseguro / 100.0#) * Me(indice).Retencion / 100.0#
                Case QuienPaga.ReAsegurador
                    parteNeta(indice) = _
                        (1.0# - Me(indice).Coaseguro / 100.0#) * (1.0# - Me(indice).Retencion / 100.0#)
            End Select
        Next
        PrimaNeta = 0
        ' Anything above the top layer limit is not indemnifiable. Example with limits 0, 100, 300
        ' and insurer shares of 20 and 50 %: 200 gives 100·0.2 + 100·0.5 = 70, and 500 is capped
        ' at 300, giving 120.
        bruta = System.Math.Min(Me.Capas(Me.NumCapas).Limite, Pbruta) ' Es el máximo indemnizable en el contrato
        ' Ahora recorremos las diferentes capas y limites del contrato
        For indice As Integer = 1 To Me.NumCapas
            limiteCapa = Me.Capas(indice).Limite
            ' La prima está en la capa C_i si está entre L_(i-1) y L_i
            If bruta <= limiteCapa Then
                limiteAnt = Me.Capas(indice - 1).Limite
                PrimaNeta = PrimaNeta + (bruta - limiteAnt) * parteNeta(indice)
                Return PrimaNeta
            Else
                PrimaNeta = PrimaNeta + (limiteCapa - Me.Capas(indice - 1).Limite) * parteNeta(indice)
            End If
        Next
        Return PrimaNeta
    End Function
End Class
''' <summary>
''' One excess-of-loss layer. Limite is the cumulative upper bound, Retencion and Coaseguro are
''' percentages from 0 to 100, and Prima is accumulated per layer.
''' </summary>
<Serializable(), CLSCompliant(True)> _
Public Structure Capa

    Public Limite As Double
    Public Retencion As Double
    Public Coaseguro As Double
    Public Prima As Double


    ''' <summary>
    ''' Each check runs on its own, so one layer can yield several messages. An empty list means the
    ''' layer passed.
    ''' </summary>
    Public Function ValidaCapa() As Collections.ArrayList
        Dim salida As New Collections.ArrayList

        If Limite <= 0.0# Then
            salida.Add(My.Resources.Idioma.LimiteCapaMenorIgualCero)
        End If
        If Retencion < 0.0# Then
            salida.Add(My.Resources.Idioma.RetencionCapaMenorQueCero)
        End If
        If Retencion > 100.0# Then
            salida.Add(My.Resources.Idioma.RetencionCapaMayorQue100)
        End If
        If Coaseguro < 0.0# Then
            salida.Add(My.Resources.Idioma.CoaseguroCapaMenorQueCero)
        End If
        If Coaseguro > 100.0# Then
            salida.Add(My.Resources.Idioma.CoaseguroCapaMayorQue100)
        End If
        Return salida
    End Function
    Public Sub EscribeBinario(ByVal bw As IO.BinaryWriter)
        bw.Write(Limite)
        bw.Write(Retencion)
        bw.Write(Coaseguro)
        bw.Write(Prima)
    End Sub
    Public Shared Function LeeBinario(ByVal br As IO.BinaryReader) As Capa
        Dim tmp As Capa
        ' Same field order as EscribeBinario.
        tmp.Limite = br.ReadDouble()
        tmp.Retencion = br.ReadDouble()
        tmp.Coaseguro = br.ReadDouble()
        tmp.Prima = br.ReadDouble()
        Return tmp
    End Function
    ''' <summary>
    ''' Capa is a structure, so calling this on a copy, such as the value returned by
    ''' CabezaPoliza.Capas, leaves the stored layer unchanged.
    ''' </summary>
    Public Sub Llena(ByVal newLimite As Double, ByVal newRetencion As Double, _
                        ByVal newCoaseguro As Double, ByVal newPrima As Double)

        Limite = newLimite
        Retencion = newRetencion
        Coaseguro = newCoaseguro
        Prima = newPrima
    End Sub
End Structure

''' <summary>
'''  «<c>DatosSeguro</c>» Esta clase engloba los datos que necesito para disponer
'''  de los seguros en todo el programa
''' </summary>
<CLSCompliantAttribute(True)> _
Public Class DatosSeguro

    Private SeguroEdificio As New CondicionesDeSeguro
    Private SeguroContenidos As New CondicionesDeSeguro
    Private SeguroConsecuenciales As New CondicionesDeSeguro
    Private SeguroConvenio As New CondicionesDeSeguro
    Private SeguroCombinado As New CondicionesDeSeguro
    Private mvarOcupantes As Integer = 0
    Private mvarRetencionPoliza As Double
    Private mvarTipoPoliza As TiposPoliza = TiposPoliza.Independientes

    ''' <summary>
    ''' Constructor de <c>DatosSeguro</c>. 
    ''' Crea los seguros de cada rubro vacíos, sin ocupantes y con pólizas independientes.
    ''' </summary>
    Public Sub New()

    End Sub
    Public Sub New(ByVal segEdif As CondicionesDeSeguro, ByVal segCont As CondicionesDeSeguro, _
                   ByVal segConsec As CondicionesDeSeguro, ByVal segConv As CondicionesDeSeguro, _
                   ByVal segComb As CondicionesDeSeguro, ByVal ocupantes As Integer, ByVal tipo As TiposPoliza, _
                   ByVal RetencionPoliza As Double)

        ' The arguments are passed to IgualaCon on instances this object already owns. The
        ' references passed in are not stored.
        SeguroEdificio.IgualaCon(segEdif)
        SeguroContenidos.IgualaCon(segCont)
        SeguroConsecuenciales.IgualaCon(segConsec)
        SeguroConvenio.IgualaCon(segConv)
        SeguroCombinado.IgualaCon(segComb)
        mvarOcupantes = ocupantes
        mvarTipoPoliza = tipo
        mvarRetencionPoliza = RetencionPoliza
    End Sub
    Public Function ValidaCoherencia() As Collections.ArrayList
        Dim tmp As Collections.ArrayList
        Dim sal As New Collections.ArrayList

        ' Each message is prefixed with its rubro name. The loop is 1-based over a 0-based
        ' ArrayList, hence tmp1 - 1.
        tmp = SeguroEdificio.ValidaCoherencia
        For tmp1 As Integer = 1 To tmp.Count
            sal.Add(My.Resources.Idioma.Edificio + tmp(tmp1 - 1).ToString)
        Next
        tmp = SeguroContenidos.ValidaCoherencia
        For tmp1 As Integer = 1 To tmp.Count
            sal.Add(My.Resources.Idioma.Contenidos + tmp(tmp1 - 1).ToString)
        Next
        tmp = SeguroConsecuenciales.ValidaCoherencia
        For tmp1 As Integer = 1 To tmp.Count
            sal.Add(My.Resources.Idioma.Consecuenciales + tmp(tmp1 - 1).ToString)
        Next
        tmp = SeguroConvenio.ValidaCoherencia
        For tmp1 As Integer = 1 To tmp.Count
            sal.Add(My.Resources.Idioma.Convenio + tmp(tmp1 - 1).ToString)
        Next
        tmp = SeguroCombinado.ValidaCoherencia
        For tmp1 As Integer = 1 To tmp.Count
            sal.Add(My.Resources.Idioma.Combinado + tmp(tmp1 - 1).ToString)
        Next
        ' A total of zero or less is rejected, and Combinado does not count towards it.
        If ValorAsegurable <= 0 Then sal.Add(My.Resources.Idioma.ValorAsegurableTotalNulo)
        If mvarOcupantes < 0 Then sal.Add(My.Resources.Idioma.NumeroOcupantesNoPuedeSerMenorCero)

        Return sal
    End Function
    Public Sub IgualaCon(ByVal newSeg As DatosSeguro)

        ' Only the rubros and the occupants are taken. The policy type and policy retention keep
        ' their current values.
        SeguroEdificio.IgualaCon(newSeg.SeguroEdificio)
        SeguroContenidos.IgualaCon(newSeg.SeguroContenidos)
        SeguroConsecuenciales.IgualaCon(newSeg.SeguroConsecuenciales)
        SeguroConvenio.IgualaCon(newSeg.SeguroConvenio)
        SeguroCombinado.IgualaCon(newSeg.SeguroCombinado)
        mvarOcupantes = newSeg.mvarOcupantes
    End Sub
    Public Sub SetRetencionPolizas(ByVal newRetPoliza As Double)
        mvarRetencionPoliza = newRetPoliza
    End Sub
    Public Sub SetSeguro(ByVal rubro As TiposRubro, ByVal newSeguro As CondicionesDeSeguro)
        ' Humana, or any other value not listed, leaves every rubro as it was.
        Select Case rubro
            Case TiposRubro.Edificio
                SeguroEdificio = New CondicionesDeSeguro(newSeguro)
            Case TiposRubro.Contenidos
                SeguroContenidos = New CondicionesDeSeguro(newSeguro)
            Case TiposRubro.Consecuencial
                SeguroConsecuenciales = New CondicionesDeSeguro(newSeguro)
            Case TiposRubro.Convenio
                SeguroConvenio = New CondicionesDeSeguro(newSeguro)
            Case TiposRubro.Combinado
                SeguroCombinado = New CondicionesDeSeguro(newSeguro)
        End Select
    End Sub
    ''' <summary>
    ''' Esta propiedad da el valor expuesto al riesgo retenido.
    ''' Su valor depende de si estamos hablando de pólizas independientes,
    ''' semiagrupadas o totalmente integradas.
    ''' </summary>
    Public ReadOnly Property ValorRetenido() As Double
        Get
            ' For Independientes, Combinado always counts, and each other rubro counts only when
            ' its PerteneceLUC is False. The grouped types multiply directly by
            ' mvarRetencionPoliza, which stays 0 until it is set.
            Select Case mvarTipoPoliza
                Case TiposPoliza.Independientes
                    Dim ValorR As Double = Me.SeguroCombinado.ValorIndemnizableRetencion

                    If Not SeguroEdificio.PerteneceLUC Then
                        ValorR += SeguroEdificio.ValorIndemnizableRetencion
                    End If
                    If Not SeguroContenidos.PerteneceLUC Then
                        ValorR += SeguroContenidos.ValorIndemnizableRetencion
                    End If
                    If Not SeguroConsecuenciales.PerteneceLUC Then
                        ValorR += SeguroConsecuenciales.ValorIndemnizableRetencion
                    End If
                    If Not SeguroConvenio.PerteneceLUC Then
                        ValorR += SeguroConvenio.ValorIndemnizableRetencion
                    End If
                    Return ValorR
                Case TiposPoliza.Agrupadas
                    Return ValorAsegurable * mvarRetencionPoliza
                Case TiposPoliza.SemiAgrupadas
                    ' Same four rubros as ValorAsegurable, without Combinado.
                    Dim tmp As Double = SeguroEdificio.ValorIndemnizableRetencion + _
                                SeguroContenidos.ValorIndemnizableRetencion + _
                                SeguroConsecuenciales.ValorIndemnizableRetencion + _
                                SeguroConvenio.ValorIndemnizableRetencion
                    Return tmp * mvarRetencionPoliza
            End Select
        End Get
    End Property
    Public ReadOnly Property ValorAsegurable() As Double
        Get
            ' Combinado is not part of the total.
            Return SeguroEdificio.Asegurable + SeguroContenidos.Asegurable + _
                   SeguroConsecuenciales.Asegurable + SeguroConvenio.Asegurable
        End Get
    End Property
    Default Public ReadOnly Property ValorAsegurablePorRubro(ByVal rubro As TiposRubro) As Double
        Get
            ' Combinado and Humana fall through and return 0.
            Select Case rubro
                Case TiposRubro.Edificio
                    Return Me.SeguroEdificio.Asegurable
                Case TiposRubro.Contenidos
                    Return Me.SeguroContenidos.Asegurable
                Case TiposRubro.Consecuencial
                    Return Me.SeguroConsecuenciales.Asegurable
                Case TiposRubro.Convenio
                    Return Me.SeguroConvenio.Asegurable
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Esta propiedad pide al programa que le facilite las condiciones que afectan
    ''' al seguro del rubro «Rubro»
    ''' </summary>
    ''' <value>Uno de los distintos rubros del enumerador <c>TiposRubro</c></value>
    ''' <returns>Un objeto <c>CondicionesDeSeguro</c></returns>
    Public ReadOnly Property Seguro(ByVal rubro As TiposRubro) As CondicionesDeSeguro
        Get
            Select Case rubro
                Case TiposRubro.Edificio
                    Return SeguroEdificio
                Case TiposRubro.Contenidos
                    Return SeguroContenidos
                Case TiposRubro.Consecuencial
                    Return SeguroConsecuenciales
                Case TiposRubro.Convenio
                    Return SeguroConvenio
                Case TiposRubro.Combinado
                    Return SeguroCombinado
                ' Humana, or any other value not listed, throws.
                Case Else
                    Throw New Exception(My.Resources.Idioma.SeHaPedidoSeguroRubroInexistente & rubro.ToString)
            End Select
        End Get
    End Property

    Public ReadOnly Property TipoPoliza() As TiposPoliza
        Get
            Return mvarTipoPoliza
        End Get
    End Property
    Public ReadOnly Property Ocupantes() As Integer
        Get
            Return mvarOcupantes
        End Get
    End Property


End Class

''' <summary>
''' Chooses whose share BrutaANeta computes.
''' </summary>
<CLSCompliantAttribute(True)> _
Public Enum QuienPaga As Integer
    Cliente = 1
    Entidad = 1
    Asegurador = 2
    ReAsegurador = 3
End Enum
