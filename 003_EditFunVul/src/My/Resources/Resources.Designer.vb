Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("EditFunVul.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        '''<summary>
        '''  Searches for a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Be_Edit() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Be Edit", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Searches for a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Cap16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Cap16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Searches for a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Cap28() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Cap28", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Searches for a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property CombCurvas() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("CombCurvas", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Searches for a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property CopGraf() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("CopGraf", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Searches for a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property FunVul() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("FunVul", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Searches for a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Her17() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Her17", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Searches for a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Her19() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Her19", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Searches for a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Her2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Her2", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Searches for a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property InicioVulner() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("InicioVulner", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Searches for a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Leyenda() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Leyenda", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Searches for a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property OpenFile() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("OpenFile", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Searches for a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property ProgCalculo2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ProgCalculo2", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Searches for a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property VerMultiple() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("VerMultiple", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
