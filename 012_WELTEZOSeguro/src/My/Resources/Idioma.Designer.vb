Option Strict On
Option Explicit On


Namespace My.Resources
    
    '''<summary>
    '''  Clase de recurso fuertemente tipado, para buscar cadenas traducidas, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Class Idioma
        
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo
        
        Friend Sub New()
            MyBase.New()
        End Sub
        
        '''<summary>
        '''  Devuelve la instancia de ResourceManager almacenada en caché utilizada por esta clase.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("WELTEZO.Seguro.Idioma", GetType(Idioma).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Reemplaza la propiedad CurrentUICulture del subproceso actual para todas las
        '''  búsquedas de recursos mediante esta clase de recurso fuertemente tipado.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a El coaseguro no puede ser mayor del 100%..
        '''</summary>
        Friend Shared ReadOnly Property CoaseguroCapaMayorQue100() As String
            Get
                Return ResourceManager.GetString("CoaseguroCapaMayorQue100", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a El coaseguro no puede ser menor de 0%..
        '''</summary>
        Friend Shared ReadOnly Property CoaseguroCapaMenorQueCero() As String
            Get
                Return ResourceManager.GetString("CoaseguroCapaMenorQueCero", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a El coaseguro no puede ser mayor del 100%..
        '''</summary>
        Friend Shared ReadOnly Property CoaseguroMayorQue100() As String
            Get
                Return ResourceManager.GetString("CoaseguroMayorQue100", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a El coaseguro no puede ser menor de 0%..
        '''</summary>
        Friend Shared ReadOnly Property CoaseguroMenorQueCero() As String
            Get
                Return ResourceManager.GetString("CoaseguroMenorQueCero", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Combinado.
        '''</summary>
        Friend Shared ReadOnly Property Combinado() As String
            Get
                Return ResourceManager.GetString("Combinado", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Consecuenciales.
        '''</summary>
        Friend Shared ReadOnly Property Consecuenciales() As String
            Get
                Return ResourceManager.GetString("Consecuenciales", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Contenidos.
        '''</summary>
        Friend Shared ReadOnly Property Contenidos() As String
            Get
                Return ResourceManager.GetString("Contenidos", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Convenio.
        '''</summary>
        Friend Shared ReadOnly Property Convenio() As String
            Get
                Return ResourceManager.GetString("Convenio", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a El deducible no puede ser mayor del 100%..
        '''</summary>
        Friend Shared ReadOnly Property DeducibleMayorQue100() As String
            Get
                Return ResourceManager.GetString("DeducibleMayorQue100", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a El deducible no puede ser mayor que el límite (en %)..
        '''</summary>
        Friend Shared ReadOnly Property DeducibleMayorQueLimite() As String
            Get
                Return ResourceManager.GetString("DeducibleMayorQueLimite", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a El deducible no puede ser menor de 0%..
        '''</summary>
        Friend Shared ReadOnly Property DeducibleMenorQueCero() As String
            Get
                Return ResourceManager.GetString("DeducibleMenorQueCero", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Edificio.
        '''</summary>
        Friend Shared ReadOnly Property Edificio() As String
            Get
                Return ResourceManager.GetString("Edificio", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a El límite de la capa 0 es menor o igual que el límite de la capa 1 en la póliza.
        '''</summary>
        Friend Shared ReadOnly Property ElLimiteCapa0EsMenorIgualQueLimiteCapa1() As String
            Get
                Return ResourceManager.GetString("ElLimiteCapa0EsMenorIgualQueLimiteCapa1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a El límite de capa es menor o igual que cero..
        '''</summary>
        Friend Shared ReadOnly Property LimiteCapaMenorIgualCero() As String
            Get
                Return ResourceManager.GetString("LimiteCapaMenorIgualCero", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a El límite excede el valor asegurable. Se fija al VA..
        '''</summary>
        Friend Shared ReadOnly Property LimiteMayorQueValorAsegurable() As String
            Get
                Return ResourceManager.GetString("LimiteMayorQueValorAsegurable", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a El límite es menor o igual que cero..
        '''</summary>
        Friend Shared ReadOnly Property LimiteMenorIgualCero() As String
            Get
                Return ResourceManager.GetString("LimiteMenorIgualCero", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a El número de ocupantes no puede ser menor que 0..
        '''</summary>
        Friend Shared ReadOnly Property NumeroOcupantesNoPuedeSerMenorCero() As String
            Get
                Return ResourceManager.GetString("NumeroOcupantesNoPuedeSerMenorCero", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a La retención debe ser superior al 0%..
        '''</summary>
        Friend Shared ReadOnly Property RetencionCapaMayorQue100() As String
            Get
                Return ResourceManager.GetString("RetencionCapaMayorQue100", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a La retención debe ser superior al 0%..
        '''</summary>
        Friend Shared ReadOnly Property RetencionCapaMenorQueCero() As String
            Get
                Return ResourceManager.GetString("RetencionCapaMenorQueCero", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a La retención indemnizatoria no puede ser mayor que el 100%..
        '''</summary>
        Friend Shared ReadOnly Property RetencionMayorQue100() As String
            Get
                Return ResourceManager.GetString("RetencionMayorQue100", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a La retención es menor a cero y se fija a 0..
        '''</summary>
        Friend Shared ReadOnly Property RetencionMenorQueCero() As String
            Get
                Return ResourceManager.GetString("RetencionMenorQueCero", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a Se ha pedido un seguro para un rubro inexistente (Edificio/Contenidos/Consecuenciales/Convenio)..
        '''</summary>
        Friend Shared ReadOnly Property SeHaPedidoSeguroRubroInexistente() As String
            Get
                Return ResourceManager.GetString("SeHaPedidoSeguroRubroInexistente", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a El valor asegurable es menor que cero y se fija a cero..
        '''</summary>
        Friend Shared ReadOnly Property ValorAsegurableMenorQueCero() As String
            Get
                Return ResourceManager.GetString("ValorAsegurableMenorQueCero", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena traducida similar a El valor asegurable total es nulo. Los rubros no pueden valorarse..
        '''</summary>
        Friend Shared ReadOnly Property ValorAsegurableTotalNulo() As String
            Get
                Return ResourceManager.GetString("ValorAsegurableTotalNulo", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
