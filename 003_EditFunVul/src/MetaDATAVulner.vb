' Wraps a vulnerability item so a property grid can show it read-only. Each visible property reads
' straight through WELTEZOCurva to the item, its MetaData, or its human and physical curves, and
' the properties are grouped by shared category keys. The nested attribute classes turn each
' attribute's string into text from the MultIdioma resources when the grid first asks for it.
' WELTEZOCurva must be set before any visible property is read, because nothing is cached and
' every getter dereferences it.
Imports WELTEZO.Capra

Public Class MetaDATAVulner
    ''' <summary>
    ''' Browsable(False) keeps this holder out of the grid, so its empty keys are not looked up for
    ''' display. The grid lists only the values read through it.
    ''' </summary>
    <SRDescriptionAttribute(""), SRDisplayName(""), System.ComponentModel.Browsable(False), SRCategoryAttribute("")> _
    Public Property WELTEZOCurva As WELTEZO.Capra.VulnerabilityItem

   <SRDescriptionAttribute("String3"), System.ComponentModel.Browsable(True), SRDisplayName("String2"), SRCategoryAttribute("String1")> _
   Public ReadOnly Property Descripcion() As String
         Get
            Return WELTEZOCurva.Description
        End Get
   End Property

   <SRCategoryAttribute("String1"), SRDescriptionAttribute("String5"), SRDisplayName("String4"), System.ComponentModel.Browsable(True)> _
   Public ReadOnly Property Nombre() As String
        Get
            ' The stored file name goes through NombreFILE first, and NombreRAIZ works on that
            ' result rather than on the raw name.
            Return NombreRAIZ(NombreFILE(WELTEZOCurva.FileName))
        End Get
   End Property

   <SRDescriptionAttribute("String7"), System.ComponentModel.Browsable(True), SRCategoryAttribute("String1"), SRDisplayName("String6")> _
   Public ReadOnly Property Tipo() As WELTEZO.HazardGrid.TipoAmenaza
        Get
            Return WELTEZOCurva.HazardType
        End Get
   End Property

   <SRDescriptionAttribute("String9"), SRDisplayName("String8"), System.ComponentModel.Browsable(True), SRCategoryAttribute("String1")> _
   Public ReadOnly Property MedIntesidad() As Integer
        Get
            Return WELTEZOCurva.IntensityMeasure
        End Get
   End Property

   <SRCategoryAttribute("String10"), SRDescriptionAttribute("String12"), System.ComponentModel.Browsable(True), SRDisplayName("String11")> _
   Public ReadOnly Property Creador() As String
        Get
            ' This and the next three properties share category key String1 0's neighbour
            ' String10, and each reads from MetaData rather than from the item itself.
            Return WELTEZOCurva.MetaData.Creator
        End Get
   End Property

   <SRDescriptionAttribute("String14"), System.ComponentModel.Browsable(True), SRCategoryAttribute("String10"), SRDisplayName("String13")> _
   Public ReadOnly Property Fecha() As Date
        Get
            Return WELTEZOCurva.MetaData.CreationDate
        End Get
   End Property

   <SRCategoryAttribute("String10"), SRDisplayName("String15"), System.ComponentModel.Browsable(True), SRDescriptionAttribute("String16")> _
   Public ReadOnly Property TipoInt() As WELTEZO.Capra.TipoIntensidad
        Get
            Return WELTEZOCurva.MetaData.IntensityType
        End Get
   End Property

   <SRDescriptionAttribute("String18"), System.ComponentModel.Browsable(True), SRCategoryAttribute("String10"), SRDisplayName("String17")> _
   Public ReadOnly Property TipoUnid() As WELTEZO.Capra.TipoUnidad
        Get
            Return WELTEZOCurva.MetaData.IntensityUnits
        End Get
   End Property

   <SRCategoryAttribute("String19"), SRDescriptionAttribute("String21"), SRDisplayName("String20"), System.ComponentModel.Browsable(True)> _
   Public ReadOnly Property HumPuntos() As Integer
        Get
            ' Unlike the X-range getters below, the point count has no Try, so any exception here
            ' reaches the caller.
            Return WELTEZOCurva.FVHumana.NumPuntos
        End Get
   End Property

   <SRCategoryAttribute("String19"), SRDescriptionAttribute("String23"), SRDisplayName("String22"), System.ComponentModel.Browsable(True)> _
   Public ReadOnly Property HumMaxX() As Double
        Get
            ' Any exception while reading the maximum, including one from an unset FVHumana, is
            ' shown as 0. A real maximum of 0 looks the same.
            Try
                Return WELTEZOCurva.FVHumana.Xmax
            Catch
                Return 0
            End Try
        End Get
   End Property

   <SRCategoryAttribute("String19"), System.ComponentModel.Browsable(True), SRDescriptionAttribute("String25"), SRDisplayName("String24")> _
   Public ReadOnly Property HumMinX() As Double
        Get
            Try
                ' Same guard as HumMaxX: any failure reading the minimum yields 0.
                Return WELTEZOCurva.FVHumana.Xmin
            Catch
                Return 0
            End Try
        End Get
   End Property

    <SRCategoryAttribute("String19"), SRDescriptionAttribute("String27"), SRDisplayName("String26"), System.ComponentModel.Browsable(True)> _
   Public ReadOnly Property HumTipMet() As WELTEZO.Capra.TipoMetodoVul
        Get
            ' The method comes from MetaData.HumanParameters, not from the FVHumana curve that the
            ' neighbouring properties use.
            Return WELTEZOCurva.MetaData.HumanParameters.Method
        End Get
   End Property

   <SRDisplayName("String29"), System.ComponentModel.Browsable(True), SRDescriptionAttribute("String30"), SRCategoryAttribute("String28")> _
   Public ReadOnly Property FisPuntos() As Integer
        Get
            Return WELTEZOCurva.FVFisica.NumPuntos
        End Get
   End Property

   <SRDescriptionAttribute("String32"), SRDisplayName("String31"), System.ComponentModel.Browsable(True), SRCategoryAttribute("String28")> _
   Public ReadOnly Property FisMaxX() As Double
        Get
            Try
                ' Physical-curve counterpart of HumMaxX: any exception is shown as 0.
                Return WELTEZOCurva.FVFisica.Xmax
            Catch
                Return 0
            End Try

        End Get
   End Property

   <SRCategoryAttribute("String28"), SRDescriptionAttribute("String34"), SRDisplayName("String33"), System.ComponentModel.Browsable(True)> _
   Public ReadOnly Property FisMinX() As Double
        Get
            Try
                Return WELTEZOCurva.FVFisica.Xmin
            Catch
                Return 0
            End Try
        End Get
    End Property

    <SRDisplayName("String35"), System.ComponentModel.Browsable(True), SRDescriptionAttribute("String36"), SRCategoryAttribute("String28")> _
    Public ReadOnly Property FisTipMet() As WELTEZO.Capra.TipoMetodoVul
        Get
            Return WELTEZOCurva.MetaData.PhysicalParameters.Method
        End Get
    End Property

    <AttributeUsage(AttributeTargets.All)>
    Friend Class SRDescriptionAttribute
        Inherits System.ComponentModel.DescriptionAttribute
        ''' <summary>
        ''' ps is set once the lookup has run, so later reads return the stored result without
        ''' another resource call.
        ''' </summary>
        Private ps As Boolean = False
        Sub New(ByVal Description As String)
            MyBase.New(Description)
        End Sub

        Public Overrides ReadOnly Property Description() As String
            Get
                If Not ps Then
                    ps = True
                    ' The constructor argument serves as a resource key. If MultIdioma has no such
                    ' key, GetString returns Nothing and the description stays Nothing from then
                    ' on, since ps prevents a retry.
                    Me.DescriptionValue = My.Resources.MultIdioma.ResourceManager.GetString(MyBase.Description)
                End If
                Return MyBase.Description
            End Get
        End Property
    End Class

    <AttributeUsage(AttributeTargets.All)> _
    Friend NotInheritable Class SRCategoryAttribute
        Inherits System.ComponentModel.CategoryAttribute
        Sub New(ByVal Category As String)
            MyBase.New(Category)
        End Sub

        Protected Overrides Function GetLocalizedString(ByVal value As String) As String
            ' Looks up the key handed to the constructor. CategoryAttribute calls this on the
            ' first read of Category and keeps the raw key when the lookup returns Nothing.
            Return My.Resources.MultIdioma.ResourceManager.GetString(MyBase.Category)
        End Function
    End Class

    <AttributeUsage(AttributeTargets.All)> _
    Friend NotInheritable Class SRDisplayName
        Inherits System.ComponentModel.DisplayNameAttribute
        Private ps As Boolean = False

        Sub New(ByVal DisplayName As String)
            MyBase.New(DisplayName)
        End Sub

        Public Overrides ReadOnly Property DisplayName() As String
            Get
                If Not Me.ps Then
                    ps = True
                    ' Replaces the key with its resource text on the first read only. A missing
                    ' key leaves DisplayNameValue as Nothing.
                    Me.DisplayNameValue = My.Resources.MultIdioma.ResourceManager.GetString(MyBase.DisplayName)
                End If
                ' In VB a Nothing string compares equal to "", so a missing key and an empty
                ' resource both fall back to NoNombre. For example, if the key String2 were
                ' absent, GetString would return Nothing and the grid would show NoNombre's text.
                If MyBase.DisplayName = "" Then
                    Return My.Resources.MultIdioma.NoNombre
                Else
                    Return MyBase.DisplayName
                End If
            End Get
        End Property
    End Class
End Class
