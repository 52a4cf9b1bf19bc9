' Maps an XML metadata record in the gmd and gco namespaces onto plain classes that XmlSerializer
' reads and writes; the classes hold no logic beyond storing fields. MD_Metadata is the root
' element. Its Items array carries the repeatable sections, and each section class nests further
' classes down to small wrappers such as gco_Decimal or gmd_Code, which hold one string or a
' code-list attribute set. The Xml attributes on each property alone set element names,
' namespaces, nesting and nullability, so renaming a property changes nothing in the XML unless
' the attribute takes its name from it. Every leaf value stays a string, so numbers, booleans and
' dates pass through unparsed and unchecked.
Option Explicit On

Imports System.Xml.Serialization

''' <summary>
''' geographic area location of resource
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"),   _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.isotc211.org/2005/gmd")> _
Public Class EX_Extent

    ''' <summary>
    ''' Written as a single description element; a Nothing value is left out of the output rather
    ''' than written empty.
    ''' </summary>
    Private descriptionField As gco_StringNil_NF

    Private geographicElementField() As EX_GeographicBoundingBox

    ''' <summary>
    ''' Holds no value of its own, only a gco nilReason attribute, so this element can say why a
    ''' vertical extent is absent; Nothing drops the element entirely.
    ''' </summary>
    Private verticalElementField As gco_nilReason

    <System.Xml.Serialization.XmlElementAttribute("description")> _
    Public Property description() As gco_StringNil_NF
        Get
            Return Me.descriptionField
        End Get
        Set(ByVal value As gco_StringNil_NF)
            Me.descriptionField = value
        End Set
    End Property

    ''' <summary>
    ''' XmlArrayItem without XmlArray makes the property name the wrapper element, so two boxes
    ''' become one geographicElement holding two EX_GeographicBoundingBox children. IsNullable false
    ''' means a Nothing entry is skipped rather than written as a nil element, so a round trip can
    ''' shorten the array.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("EX_GeographicBoundingBox", GetType(EX_GeographicBoundingBox), IsNullable:=false)> _
    Public Property geographicElement() As EX_GeographicBoundingBox()
        Get
            Return Me.geographicElementField
        End Get
        Set(ByVal value() As EX_GeographicBoundingBox)
            Me.geographicElementField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("verticalElement")> _
    Public Property verticalElement() As gco_nilReason
        Get
            Return Me.verticalElementField
        End Get
        Set(ByVal value As gco_nilReason)
            Me.verticalElementField = value
        End Set
    End Property
End Class

''' <summary>
''' geographic location of the dataset (by four coordinates or by geographic identifier)
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
System.SerializableAttribute(), _
System.ComponentModel.DesignerCategoryAttribute("code"), _
System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.isotc211.org/2005/gmd")> _
Public Class EX_GeographicBoundingBox

    ''' <summary>
    ''' The four bounds stay as gco_Decimal strings, so nothing checks their ranges or that west is
    ''' at or below east; a box with west 170 and east -170 passes through exactly as given.
    ''' </summary>
    Private westBoundLongitudeField As gco_Decimal

    Private eastBoundLongitudeField As gco_Decimal

    Private southBoundLatitudeField As gco_Decimal

    Private northBoundLatitudeField As gco_Decimal

    ''' <summary>
    ''' Each bound is its own element wrapping a gco Decimal child, for example westBoundLongitude
    ''' holding a Decimal with text 12.5. No member sets Order, so the elements follow member order:
    ''' west, east, south, north.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("westBoundLongitude")> _
    Public Property westBoundLongitude() As gco_Decimal
        Get
            Return Me.westBoundLongitudeField
        End Get
        Set(ByVal value As gco_Decimal)
            Me.westBoundLongitudeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("eastBoundLongitude")> _
    Public Property eastBoundLongitude() As gco_Decimal
        Get
            Return Me.eastBoundLongitudeField
        End Get
        Set(ByVal value As gco_Decimal)
            Me.eastBoundLongitudeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("southBoundLatitude")> _
    Public Property southBoundLatitude() As gco_Decimal
        Get
            Return Me.southBoundLatitudeField
        End Get
        Set(ByVal value As gco_Decimal)
            Me.southBoundLatitudeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("northBoundLatitude")> _
    Public Property northBoundLatitude() As gco_Decimal
        Get
            Return Me.northBoundLatitudeField
        End Get
        Set(ByVal value As gco_Decimal)
            Me.northBoundLatitudeField = value
        End Set
    End Property
End Class

''' <summary>
''' identification info
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.isotc211.org/2005/gmd")> _
Public Class MD_IdentificationInfo

    ''' <summary>
    ''' The array uses XmlElement, not XmlArrayItem, so each entry becomes a repeated
    ''' MD_DataIdentification element directly under identificationInfo, with no extra wrapper.
    ''' </summary>
    Private mD_DataIdentificationField() As MD_DataIdentification

    <System.Xml.Serialization.XmlElementAttribute("MD_DataIdentification")> _
    Public Property MD_DataIdentification() As MD_DataIdentification()
        Get
            Return Me.mD_DataIdentificationField
        End Get
        Set(ByVal value() As MD_DataIdentification)
            Me.mD_DataIdentificationField = value
        End Set
    End Property
End Class

''' <summary>
''' MD_Distribution Class
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.isotc211.org/2005/gmd")> _
Public Class MD_Distribution

    ''' <summary>
    ''' Flat form: each entry becomes its own distributionFormat element, each holding an
    ''' MD_DistributionFormat, and a Nothing entry is skipped.
    ''' </summary>
    Private distributionFormatField() As MD_DistributionFormat

    ''' <summary>
    ''' Three array depths model three levels of XML nesting under one distributor wrapper element.
    ''' </summary>
    Private distributorField()()() As CI_ResponsibleParty

    <System.Xml.Serialization.XmlElementAttribute("distributionFormat", GetType(MD_DistributionFormat), IsNullable:=false)> _
    Public Property distributionFormat() As MD_DistributionFormat()
        Get
            Return Me.distributionFormatField
        End Get
        Set(ByVal value() As MD_DistributionFormat)
            Me.distributionFormatField = value
        End Set
    End Property

    ''' <summary>
    ''' NestingLevel ties each XmlArrayItem to one array depth, whatever order the attributes are
    ''' listed in: level 0 items are MD_Distributor, level 1 distributorContact, level 2
    ''' CI_ResponsibleParty. So distributor(0)(1)(2) is the third party in the second contact of the
    ''' first distributor, and an array shaped {{{a, b}}} writes one MD_Distributor with one
    ''' distributorContact holding a and b. A further depth would need another attribute at the next
    ''' level.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("distributorContact", GetType(CI_ResponsibleParty()), IsNullable:=false, NestingLevel:=1), _
     System.Xml.Serialization.XmlArrayItemAttribute("MD_Distributor", GetType(CI_ResponsibleParty()()), IsNullable:=false), _
     System.Xml.Serialization.XmlArrayItemAttribute("CI_ResponsibleParty", GetType(CI_ResponsibleParty), IsNullable:=false, NestingLevel:=2)> _
    Public Property distributor() As CI_ResponsibleParty()()()
        Get
            Return Me.distributorField
        End Get
        Set(ByVal value As CI_ResponsibleParty()()())
            Me.distributorField = value
        End Set
    End Property
End Class

''' <summary>
''' Describes one distribution format as name, version and specification elements. name uses the _NF
''' wrapper and the other two the plain one, but both write the same gco CharacterString child, so
''' the difference does not show in the XML.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.isotc211.org/2005/gmd")> _
Public Class MD_Format
    Private nameField As gco_CharacterString_NF

    Private versionField As gco_CharacterString

    Private specificationField As gco_CharacterString

    <System.Xml.Serialization.XmlElementAttribute("name")> _
    Public Property name() As gco_CharacterString_NF
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As gco_CharacterString_NF)
            Me.nameField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("version")> _
    Public Property version() As gco_CharacterString
        Get
            Return Me.versionField
        End Get
        Set(ByVal value As gco_CharacterString)
            Me.versionField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("specification")> _
    Public Property specification() As gco_CharacterString
        Get
            Return Me.specificationField
        End Get
        Set(ByVal value As gco_CharacterString)
            Me.specificationField = value
        End Set
    End Property
End Class

''' <summary>
'''  MD_DistributionFormat Class
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.isotc211.org/2005/gmd")> _
Public Class MD_DistributionFormat

    ''' <summary>
    ''' The field name differs from the property, but only the property and its attribute shape the
    ''' output: repeated MD_Format elements with no wrapper.
    ''' </summary>
    Private distributionFormatField() As MD_Format

    <System.Xml.Serialization.XmlElementAttribute("MD_Format", GetType(MD_Format), IsNullable:=false)> _
    Public Property MD_Format() As MD_Format()
        Get
            Return Me.distributionFormatField
        End Get
        Set(ByVal value() As MD_Format)
            Me.distributionFormatField = value
        End Set
    End Property
End Class

''' <summary>
''' MD_DistributionInfo Class
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.isotc211.org/2005/gmd")> _
Public Class MD_DistributionInfo

    ''' <summary>
    ''' A single optional child. MD_Metadata reaches it through an Items entry named
    ''' distributionInfo, so the XML path runs distributionInfo, MD_Distribution, then
    ''' distributionFormat and distributor.
    ''' </summary>
    Private mD_DistributionField As MD_Distribution

    <System.Xml.Serialization.XmlElementAttribute("MD_Distribution")> _
    Public Property MD_Distribution() As MD_Distribution
        Get
            Return Me.mD_DistributionField
        End Get
        Set(ByVal value As MD_Distribution)
            Me.mD_DistributionField = value
        End Set
    End Property
End Class

''' <summary>
''' Grid data are spatial data organized in a matrix of one, two,  or more dimensions with assigned grid coordinate values.  The term grid is used in its broadest sense, to include all regular tessellations made up of one, two, three, or more dimensional cells.  For example, one-dimensional grids include simple lines of regular length; two-dimensional grids include triangular, rectangular,  square, or hexagonal cells; and three-dimensional grids include tetrahedrons, rectangular solids, and other volume units.  A particular spatial data&apos;s spatial representation may include a combination of one-, two-, and three-dimensional grids, such as for a three-dimensional array of two-dimensional grids.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.isotc211.org/2005/gmd")> _
Public Class MD_GridSpatialRepresentation

    ''' <summary>
    ''' Kept as a gco_Integer string. Nothing ties it to the number of axisDimensionProperties
    ''' entries, so callers keep the count and the array in step themselves.
    ''' </summary>
    Private numberOfDimensionsField As gco_Integer

    Private axisDimensionPropertiesField() As axisDimension

    Private cellGeometryField() As gmd_Code

    Private transformationParameterAvailabilityField As gco_Boolean

    <System.Xml.Serialization.XmlElementAttribute("numberOfDimensions")> _
    Public Property numberOfDimensions() As gco_Integer
        Get
            Return Me.numberOfDimensionsField
        End Get
        Set(ByVal value As gco_Integer)
            Me.numberOfDimensionsField = value
        End Set
    End Property

    ''' <summary>
    ''' Flat repeated axisDimensionProperties elements, each wrapping an axisDimension that lists
    ''' its MD_Dimension children flat. Two axes can therefore be two entries here or one entry
    ''' holding two dimensions; both shapes serialize.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("axisDimensionProperties", GetType(axisDimension), IsNullable:=false)> _
    Public Property axisDimensionProperties() As axisDimension()
        Get
            Return Me.axisDimensionPropertiesField
        End Get
        Set(ByVal value() As axisDimension)
            Me.axisDimensionPropertiesField = value
        End Set
    End Property

    ''' <summary>
    ''' Wrapper form: one cellGeometry element holds an MD_CellGeometryCode child per gmd_Code, each
    ''' with codeList and codeListValue attributes and its text.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("MD_CellGeometryCode", GetType(gmd_Code))> _
    Public Property cellGeometry() As gmd_Code()
        Get
            Return Me.cellGeometryField
        End Get
        Set(ByVal value() As gmd_Code)
            Me.cellGeometryField = value
        End Set
    End Property

    ''' <summary>
    ''' Written as transformationParameterAvailability with a gco Boolean child whose text is stored
    ''' verbatim, so values other than true or false are not rejected.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("transformationParameterAvailability")> _
    Public Property transformationParameterAvailability() As gco_Boolean
        Get
            Return Me.transformationParameterAvailabilityField
        End Get
        Set(ByVal value As gco_Boolean)
            Me.transformationParameterAvailabilityField = value
        End Set
    End Property
End Class

''' <summary>
''' MD_VectorSpatialRepresentation Class
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
System.SerializableAttribute(), _
System.ComponentModel.DesignerCategoryAttribute("code"), _
System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.isotc211.org/2005/gmd")> _
Public Class MD_VectorSpatialRepresentation

    ''' <summary>
    ''' Wrapper form, as with cellGeometry: one topologyLevel element with an MD_TopologyLevelCode
    ''' child per entry.
    ''' </summary>
    Private topologyLevelField() As gmd_Code

    Private geometricObjectsField() As Spatial_GeoObj

    <System.Xml.Serialization.XmlArrayItemAttribute("MD_TopologyLevelCode", GetType(gmd_Code))> _
    Public Property topologyLevel() As gmd_Code()
        Get
            Return Me.topologyLevelField
        End Get
        Set(ByVal value() As gmd_Code)
            Me.topologyLevelField = value
        End Set
    End Property

    ''' <summary>
    ''' Flat repeated geometricObjects elements, each a Spatial_GeoObj listing MD_GeometricObjects
    ''' entries. The path is geometricObjects, MD_GeometricObjects, then geometricObjectType and
    ''' geometricObjectCount.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("geometricObjects", GetType(Spatial_GeoObj), IsNullable:=false)> _
    Public Property geometricObjects() As Spatial_GeoObj()
        Get
            Return Me.geometricObjectsField
        End Get
        Set(ByVal value() As Spatial_GeoObj)
            Me.geometricObjectsField = value
        End Set
    End Property
End Class

''' <summary>
''' Dimension MD_Dimension Class
'''   Axis properties
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
System.SerializableAttribute(), _
System.ComponentModel.DesignerCategoryAttribute("code"), _
System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.isotc211.org/2005/gmd")> _
Public Class MD_Dimension

    Private dimensionNameField() As gmd_Code

    Private dimensionSizeField As gco_Integer

    Private resolutionField As MD_DimensionResolution

    ''' <summary>
    ''' Wrapper form: dimensionName holds an MD_DimensionNameTypeCode child per gmd_Code, so an
    ''' empty array still writes an empty dimensionName element while Nothing writes none.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("MD_DimensionNameTypeCode", GetType(gmd_Code))> _
    Public Property dimensionName() As gmd_Code()
        Get
            Return Me.dimensionNameField
        End Get
        Set(ByVal value() As gmd_Code)
            Me.dimensionNameField = value
        End Set
    End Property

    ''' <summary>
    ''' The size text is kept as given: "1024" round-trips unchanged, and a non-numeric value is
    ''' accepted.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("dimensionSize")> _
    Public Property dimensionSize() As gco_Integer
        Get
            Return Me.dimensionSizeField
        End Get
        Set(ByVal value As gco_Integer)
            Me.dimensionSizeField = value
        End Set
    End Property

    ''' <summary>
    ''' Optional. When set, it writes a resolution element holding the Distance and Length children
    ''' of MD_DimensionResolution.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("resolution")> _
    Public Property resolution() As MD_DimensionResolution
        Get
            Return Me.resolutionField
        End Get
        Set(ByVal value As MD_DimensionResolution)
            Me.resolutionField = value
        End Set
    End Property
End Class

''' <summary>
''' MD_DimensionResolution Class
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.isotc211.org/2005/gmd")> _
Public Class MD_DimensionResolution

    Private distanceField As Distance

    Private lengthField As Length

    ''' <summary>
    ''' The element name comes from the property and sits in the gco namespace while the class stays
    ''' in gmd. IsNullable True writes a Nothing value as an empty element marked xsi:nil instead of
    ''' dropping it, so once a resolution exists both Distance and Length appear. Nothing stops both
    ''' being set.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Namespace:="http://www.isotc211.org/2005/gco", IsNullable:=True)> _
    Public Property Distance() As Distance
        Get
            Return Me.distanceField
        End Get
        Set(ByVal value As Distance)
            Me.distanceField = value
        End Set
    End Property

    ''' <summary>
    ''' Same rule as Distance: a Nothing Length writes a nil element in gco. Length with uom m and
    ''' text 30 comes out as a Length element with a uom attribute and the text 30.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Namespace:="http://www.isotc211.org/2005/gco", IsNullable:=True)> _
    Public Property Length() As Length
        Get
            Return Me.lengthField
        End Get
        Set(ByVal value As Length)
            Me.lengthField = value
        End Set
    End Property
End Class

''' <summary>
''' MD_GeometricObjects
'''   returns objects used to spatially represent a feature
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.isotc211.org/2005/gmd")> _
Public Class MD_GeometricObjects

    Private geometricObjectTypeField() As gmd_Code

    Private geometricObjectCountField As gco_Integer

    ''' <summary>
    ''' Wrapper form: geometricObjectType holds an MD_GeometricObjectTypeCode child per entry.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("MD_GeometricObjectTypeCode", GetType(gmd_Code))> _
    Public Property geometricObjectType() As gmd_Code()
        Get
            Return Me.geometricObjectTypeField
        End Get
        Set(ByVal value() As gmd_Code)
            Me.geometricObjectTypeField = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as text. Nothing ties it to the number of geometricObjectType entries or checks that
    ''' it is numeric.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("geometricObjectCount")> _
    Public Property geometricObjectCount() As gco_Integer
        Get
            Return Me.geometricObjectCountField
        End Get
        Set(ByVal value As gco_Integer)
            Me.geometricObjectCountField = value
        End Set
    End Property
End Class

''' <summary>
''' Spatial_GeoObj
'''   similar to the ISO19107 information model for geometric objects 
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.isotc211.org/2005/gmd")> _
Public Class Spatial_GeoObj

    ''' <summary>
    ''' The field and property names differ, but the output is repeated MD_GeometricObjects elements
    ''' with no wrapper.
    ''' </summary>
    Private geoObjField() As MD_GeometricObjects

    <System.Xml.Serialization.XmlElementAttribute("MD_GeometricObjects", GetType(MD_GeometricObjects), IsNullable:=false)> _
    Public Property MD_GeometricObjects() As MD_GeometricObjects()
        Get
            Return Me.geoObjField
        End Get
        Set(ByVal value() As MD_GeometricObjects)
            Me.geoObjField = value
        End Set
    End Property
End Class

''' <summary>
''' Holds the MD_Dimension entries inside one axisDimensionProperties element of
''' MD_GridSpatialRepresentation. Its array uses XmlElement, so it adds no wrapper of its own
''' between that element and the dimensions.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.isotc211.org/2005/gmd")> _
Public Class axisDimension

    Private axisDimField() As MD_Dimension

    <System.Xml.Serialization.XmlElementAttribute("MD_Dimension", GetType(MD_Dimension), IsNullable:=false)> _
    Public Property MD_Dimension() As MD_Dimension()
        Get
            Return Me.axisDimField
        End Get
        Set(ByVal value() As MD_Dimension)
            Me.axisDimField = value
        End Set
    End Property
End Class

''' <summary>
''' method used to represent geographic information
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
System.SerializableAttribute(), _
System.ComponentModel.DesignerCategoryAttribute("code"), _
System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.isotc211.org/2005/gmd")> _
Public Class MD_SpatialRepresentationInfo

    ''' <summary>
    ''' The two representations are optional and independent. Each Nothing one is left out; setting
    ''' both writes grid before vector inside one spatialRepresentationInfo element, following
    ''' member order.
    ''' </summary>
    Private mD_GridSpatialRepresentationField As MD_GridSpatialRepresentation

    Private mD_VectorSpatialRepresentationField As MD_VectorSpatialRepresentation

    <System.Xml.Serialization.XmlElementAttribute("MD_GridSpatialRepresentation")> _
    Public Property MD_GridSpatialRepresentation() As MD_GridSpatialRepresentation
        Get
            Return Me.mD_GridSpatialRepresentationField
        End Get
        Set(ByVal value As MD_GridSpatialRepresentation)
            Me.mD_GridSpatialRepresentationField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("MD_VectorSpatialRepresentation")> _
    Public Property MD_VectorSpatialRepresentation() As MD_VectorSpatialRepresentation
        Get
            Return Me.mD_VectorSpatialRepresentationField
        End Get
        Set(ByVal value As MD_VectorSpatialRepresentation)
            Me.mD_VectorSpatialRepresentationField = value
        End Set
    End Property
End Class

''' <summary>
''' Scope codes of the resource described by the metadata
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.isotc211.org/2005/gmd")> _
Public Class MD_HierarchyLevel

    Private mD_ScopeCodeField() As gmd_Code

    ''' <summary>
    ''' Flat repeated MD_ScopeCode elements. With IsNullable True a Nothing entry writes an xsi:nil
    ''' element rather than vanishing, so an array of three with one Nothing still writes three
    ''' elements and reads back as three.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("MD_ScopeCode", IsNullable:=true)> _
    Public Property MD_ScopeCode() As gmd_Code()
        Get
            Return Me.mD_ScopeCodeField
        End Get
        Set(ByVal value() As gmd_Code)
            Me.mD_ScopeCodeField = value
        End Set
    End Property
End Class

''' <summary>
'''  reference system information
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.isotc211.org/2005/gmd")> _
Public Class MD_ReferenceSystemInfo

    Private mD_ReferenceSystemField()()() As gco_CharacterString_NF

    ''' <summary>
    ''' NestingLevel sets the depths: the MD_ReferenceSystem wrapper holds referenceSystemIdentifier
    ''' items (level 0), each holding RS_Identifier items (level 1), each holding code elements
    ''' (level 2) whose gco CharacterString carries the text. So MD_ReferenceSystem(0)(0)(0) is the
    ''' first code of the first identifier. The attributes are listed out of level order, which does
    ''' not matter because NestingLevel assigns them.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("referenceSystemIdentifier", GetType(gco_CharacterString_NF()()), IsNullable:=false), _
     System.Xml.Serialization.XmlArrayItemAttribute("code", GetType(gco_CharacterString_NF), IsNullable:=false, NestingLevel:=2), _
     System.Xml.Serialization.XmlArrayItemAttribute("RS_Identifier", GetType(gco_CharacterString_NF()), IsNullable:=false, NestingLevel:=1)> _
    Public Property MD_ReferenceSystem() As gco_CharacterString_NF()()()
        Get
            Return Me.mD_ReferenceSystemField
        End Get
        Set(ByVal value()()() As gco_CharacterString_NF)
            Me.mD_ReferenceSystemField = value
        End Set
    End Property
End Class

''' <summary>
''' Main encoded spatial classes
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.isotc211.org/2005/gmd"), _
 System.Xml.Serialization.XmlRootAttribute(Namespace:="http://www.isotc211.org/2005/gmd", IsNullable:=false)> _
Public Class MD_Metadata
    'MD_Metadata
    Private itemsField() As Object

    ''' <summary>
    ''' The standard name and version, the file identifier and the dataset URI are single optional
    ''' elements outside Items, each wrapping a gco CharacterString; Nothing drops them.
    ''' </summary>
    Private metadataStandardNameField As gco_CharacterString

    Private metadataStandardVersionField As gco_CharacterString

    Private fileIdentifierField As gco_CharacterString

    Private dataSetURIField As gco_CharacterString

    Private characterSetField As MD_CharacterSet

    Private languageField() As Language

    Private resourceMaintenanceField As MD_MaintenanceInformation

    ''' <summary>
    ''' Prefixes the caller adds here are declared on the root element when writing, and
    ''' declarations found on the root are collected here when reading. Left as Nothing, the
    ''' serializer chooses its own prefixes.
    ''' </summary>
    <System.Xml.Serialization.XmlNamespaceDeclarationsAttribute()> _
    Public xmlns As System.Xml.Serialization.XmlSerializerNamespaces

    ''' <summary>
    ''' A choice list: each attribute pairs one element name with one runtime type, so the
    ''' serializer names each entry by its type and keeps array order. An MD_DistributionInfo entry
    ''' writes distributionInfo, a gco_Date entry dateStamp; reading maps each name back to its
    ''' type. Because the mapping is by type, an unlisted type such as plain gco_CharacterString
    ''' makes the serializer throw, and no two names can share a type. With no Order set, the whole
    ''' Items sequence comes before the named members below.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("MD_LegalConstraints", GetType(MD_LegalConstraints)), _
     System.Xml.Serialization.XmlElementAttribute("distributionInfo", GetType(MD_DistributionInfo)), _
     System.Xml.Serialization.XmlElementAttribute("hierarchyLevel", GetType(MD_HierarchyLevel)), _
     System.Xml.Serialization.XmlElementAttribute("CI_Citation", GetType(CI_Citation)), _
     System.Xml.Serialization.XmlElementAttribute("dateStamp", GetType(gco_Date)), _
     System.Xml.Serialization.XmlElementAttribute("useLimitation", GetType(gco_CharacterString_NF)), _
     System.Xml.Serialization.XmlElementAttribute("metadataConstraints", GetType(MD_Constraints)), _
     System.Xml.Serialization.XmlElementAttribute("spatialRepresentationInfo", GetType(MD_SpatialRepresentationInfo)), _
     System.Xml.Serialization.XmlElementAttribute("MD_RestrictionCode", GetType(gmd_Code), IsNullable:=true), _
     System.Xml.Serialization.XmlElementAttribute("contentInfo", GetType(MD_ContentInfo)), _
     System.Xml.Serialization.XmlElementAttribute("identificationInfo", GetType(MD_IdentificationInfo)), _
     System.Xml.Serialization.XmlElementAttribute("contact", GetType(MD_Contact)), _
     System.Xml.Serialization.XmlElementAttribute("referenceSystemInfo", GetType(MD_ReferenceSystemInfo)), _
     System.Xml.Serialization.XmlElementAttribute("CI_ResponsibleParty", GetType(CI_ResponsibleParty))> _
    Public Property Items() As Object()
        Get
            ' Returns the live array, not a copy, so changes to its elements show in the next
            ' serialization; Nothing writes none of the choice elements.
            Return Me.itemsField
        End Get
        Set(ByVal value() As Object)
            Me.itemsField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("metadataStandardName", GetType(gco_CharacterString))> _
    Public Property metadataStandardName() As gco_CharacterString
        Get
            Return Me.metadataStandardNameField
        End Get
        Set(ByVal value As gco_CharacterString)
            Me.metadataStandardNameField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("metadataStandardVersion", GetType(gco_CharacterString))> _
    Public Property metadataStandardVersion() As gco_CharacterString
        Get
            Return Me.metadataStandardVersionField
        End Get
        Set(ByVal value As gco_CharacterString)
            Me.metadataStandardVersionField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("fileIdentifier", GetType(gco_CharacterString))> _
    Public Property fileIdentifier() As gco_CharacterString
        Get
            Return Me.fileIdentifierField
        End Get
        Set(ByVal value As gco_CharacterString)
            Me.fileIdentifierField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("dataSetURI", GetType(gco_CharacterString))> _
    Public Property dataSetURI() As gco_CharacterString
        Get
            Return Me.dataSetURIField
        End Get
        Set(ByVal value As gco_CharacterString)
            Me.dataSetURIField = value
        End Set
    End Property

    ''' <summary>
    ''' Flat repeated language elements, one per array entry, with no wrapper.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("language", GetType(Language))> _
    Public Property language() As Language()
        Get
            Return Me.languageField
        End Get
        Set(ByVal value() As Language)
            Me.languageField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("characterSet")> _
    Public Property characterSet() As MD_CharacterSet
        Get
            Return Me.characterSetField
        End Get
        Set(ByVal value As MD_CharacterSet)
            Me.characterSetField = value
        End Set
    End Property

    ''' <summary>
    ''' The element is named MD_MaintenanceInformation, not after the property. Renaming the
    ''' property leaves the XML unchanged, while editing the attribute string changes what is read
    ''' and written.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("MD_MaintenanceInformation")> _
    Public Property resourceMaintenance() As MD_MaintenanceInformation
        Get
            Return Me.resourceMaintenanceField
        End Get
        Set(ByVal value As MD_MaintenanceInformation)
            Me.resourceMaintenanceField = value
        End Set
    End Property

End Class

''' <summary>
''' Wraps one URL string. With no Xml attribute on the property, it writes as a URL child element in
''' the gmd namespace, and Nothing is left out.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.isotc211.org/2005/gmd")> _
Public Class gmd_URL

    Private uRLField As String

    Public Property URL() As String
        Get
            Return Me.uRLField
        End Get
        Set(ByVal value As String)
            Me.uRLField = value
        End Set
    End Property
End Class

''' <summary>
'''   identification string namespace (recommended naming convention is the URL of the dictionary or code list).
'''   identification within the namespace
'''   used when local namespace is assumed and omitted from the instance
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.isotc211.org/2005/gmd")> _
Public Class gmd_Code

    ''' <summary>
    ''' codeList and codeListValue become attributes on the enclosing element and Value becomes its
    ''' text. A code with codeListValue dataset and Value dataset writes the element with
    ''' codeListValue="dataset" and the text dataset; the element's name always comes from the
    ''' property holding the gmd_Code.
    ''' </summary>
    Private codeListField As String

    Private codeListValueField As String

    Private valueField As String

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property codeList() As String
        Get
            Return Me.codeListField
        End Get
        Set(ByVal value As String)
            Me.codeListField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property codeListValue() As String
        Get
            Return Me.codeListValueField
        End Get
        Set(ByVal value As String)
            Me.codeListValueField = value
        End Set
    End Property

    ''' <summary>
    ''' XmlText puts this in the element body. A Nothing Value with attributes set writes an element
    ''' carrying only its attributes.
    ''' </summary>
    <System.Xml.Serialization.XmlTextAttribute()> _
    Public Property Value() As String
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As String)
            Me.valueField = value
        End Set
    End Property
End Class

''' <comments> Category codes for use in identifying thematic groups of Metadata. </comments>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.isotc211.org/2005/gmd")> _
Public Class gmd_TopicCategoryCode

    ''' <summary>
    ''' With no Xml attribute, the string writes as an MD_TopicCategoryCode child in the gmd
    ''' namespace holding the code text.
    ''' </summary>
    Private mD_TopicCategoryCodeField As String

    Public Property MD_TopicCategoryCode() As String
        Get
            Return Me.mD_TopicCategoryCodeField
        End Get
        Set(ByVal value As String)
            Me.mD_TopicCategoryCodeField = value
        End Set
    End Property
End Class

''' <summary>
''' Basic type for the description of a spatial resolution in a chosen distance unit of measure
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.isotc211.org/2005/gco"), _
 System.Xml.Serialization.XmlRootAttribute(Namespace:="http://www.isotc211.org/2005/gco", IsNullable:=true)> _
Public Class Distance

    ''' <summary>
    ''' uom goes out as an attribute and Value as the element text. Both are free strings, so
    ''' neither the unit nor the number is checked or converted. The class-level root mapping also
    ''' lets it serialize alone as a nullable gco root.
    ''' </summary>
    Private uomField As String

    Private valueField As String

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property uom() As String
        Get
            Return Me.uomField
        End Get
        Set(ByVal value As String)
            Me.uomField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlTextAttribute()> _
    Public Property Value() As String
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As String)
            Me.valueField = value
        End Set
    End Property
End Class

''' <summary>
''' Basic type for the description of a spatial resolution in a chosen length unit, for example meters
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.isotc211.org/2005/gco"), _
 System.Xml.Serialization.XmlRootAttribute(Namespace:="http://www.isotc211.org/2005/gco", IsNullable:=true)> _
Public Class Length
    ''' <summary>
    ''' Same layout as Distance, a uom attribute plus text; the two classes differ only in the
    ''' element name they appear under.
    ''' </summary>
    Private uomField As String

    Private valueField As String

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property uom() As String
        Get
            Return Me.uomField
        End Get
        Set(ByVal value As String)
            Me.uomField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlTextAttribute()> _
    Public Property Value() As String
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As String)
            Me.valueField = value
        End Set
    End Property
End Class

''' <summary>
'''   Character string basic type.  May be used as an abstract property for any character string.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.isotc211.org/2005/gmd")> _
Public Class gco_CharacterString

    ''' <summary>
    ''' The string is written as a CharacterString child in the gco namespace, while the enclosing
    ''' element takes gmd from its property, for example fileIdentifier holding a gco
    ''' CharacterString with the identifier text.
    ''' </summary>
    Private characterStringField As String

    <System.Xml.Serialization.XmlElementAttribute(Namespace:="http://www.isotc211.org/2005/gco")> _
    Public Property CharacterString() As String
        Get
            Return Me.characterStringField
        End Get
        Set(ByVal value As String)
            Me.characterStringField = value
        End Set
    End Property
End Class

''' <summary>
''' Character string basic type.  May be used as an abstract property for any character string.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.isotc211.org/2005/gmd"), _
 System.Xml.Serialization.XmlRootAttribute(Namespace:="http://www.isotc211.org/2005/gmd", IsNullable:=false)> _
Public Class gco_CharacterString_NF

    ''' <summary>
    ''' Same XML shape as gco_CharacterString, but as a separate type it has its own root mapping
    ''' and is the one Items maps to useLimitation, so the two are not interchangeable there.
    ''' </summary>
    Private characterStringField As String

    <System.Xml.Serialization.XmlElementAttribute(Namespace:="http://www.isotc211.org/2005/gco")> _
    Public Property CharacterString() As String
        Get
            Return Me.characterStringField
        End Get
        Set(ByVal value As String)
            Me.characterStringField = value
        End Set
    End Property
End Class

''' <summary>
''' Basic type for the description of dates when time is not necessarily known or needed
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.isotc211.org/2005/gmd")> _
Public Class gco_Date

    ''' <summary>
    ''' The date text is stored and written back as given, never parsed into a Date, so its format
    ''' is whatever the caller supplies. The brackets only escape the keyword; the element is still
    ''' named Date.
    ''' </summary>
    Private dateField As String

    <System.Xml.Serialization.XmlElementAttribute(Namespace:="http://www.isotc211.org/2005/gco")> _
    Public Property [Date]() As String
        Get
            Return Me.dateField
        End Get
        Set(ByVal value As String)
            Me.dateField = value
        End Set
    End Property
End Class

''' <summary>
''' Boolean (true or false)
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.isotc211.org/2005/gmd")> _
Public Class gco_Boolean

    ''' <summary>
    ''' The brackets escape the keyword, so the element is Boolean in gco; its text is stored
    ''' verbatim.
    ''' </summary>
    Private booleanField As String

    <System.Xml.Serialization.XmlElementAttribute(Namespace:="http://www.isotc211.org/2005/gco")> _
    Public Property [Boolean]() As String
        Get
            Return Me.booleanField
        End Get
        Set(ByVal value As String)
            Me.booleanField = value
        End Set
    End Property
End Class

''' <summary>
''' Basic type used to record counter that can be an arbitrary precision integer.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.isotc211.org/2005/gmd")> _
Public Class gco_Integer

    ''' <summary>
    ''' Stored as text, so digit strings of any length round-trip without overflow; nothing is
    ''' parsed or checked.
    ''' </summary>
    Private integerField As String

    <System.Xml.Serialization.XmlElementAttribute(Namespace:="http://www.isotc211.org/2005/gco")> _
    Public Property [Integer]() As String
        Get
            Return Me.integerField
        End Get
        Set(ByVal value As String)
            Me.integerField = value
        End Set
    End Property
End Class

''' <summary>
''' 'Decimal' is the floating-point decimal number with a limited, but not specified, precision.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.isotc211.org/2005/gmd")> _
Public Class gco_Decimal

    ''' <summary>
    ''' Text keeps the exact digits written: "-0.50" stays "-0.50" instead of being normalised, and
    ''' no culture-specific number parsing takes place.
    ''' </summary>
    Private decimalField As String

    <System.Xml.Serialization.XmlElementAttribute(Namespace:="http://www.isotc211.org/2005/gco")> _
    Public Property [Decimal]() As String
        Get
            Return Me.decimalField
        End Get
        Set(ByVal value As String)
            Me.decimalField = value
        End Set
    End Property
End Class

''' <summary>
''' Stands for an element with no content, only a reason attribute, as used for verticalElement in
''' EX_Extent.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.isotc211.org/2005/gmd")> _
Public Class gco_nilReason

    Private nilReasonField As String

    ''' <summary>
    ''' Qualified form in the gco namespace forces a prefixed attribute such as
    ''' gco:nilReason="missing" instead of an unqualified nilReason. A Nothing value writes the
    ''' enclosing element empty, with no attribute.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace:="http://www.isotc211.org/2005/gco")> _
    Public Property nilReason() As String
        Get
            Return Me.nilReasonField
        End Get
        Set(ByVal value As String)
            Me.nilReasonField = value
        End Set
    End Property
End Class

''' <summary>
''' Free text name
'''   Code name recommended for internationally recognized code lists [ISO 19115:2003]
''' 'Names' are examples of LocalNames.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.isotc211.org/2005/gmd")> _
Public Class gco_LocalName

    Private localNameField As String

    ''' <summary>
    ''' As with the other gco wrappers, the name text goes into a gco LocalName child of whatever
    ''' element holds this object, and a Nothing value leaves that child out.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute(Namespace:="http://www.isotc211.org/2005/gco")> _
    Public Property LocalName() As String
        Get
            Return Me.localNameField
        End Get
        Set(ByVal value As String)
            Me.localNameField = value
        End Set
    End Property
End Class
