' These classes form the object tree that XmlSerializer maps to and from metadata XML in the gmd
' namespace, plus a StructuralItem record kept in no namespace. Every class only keeps private
' fields behind plain get/set properties, so the serialization attributes alone decide element
' names, wrappers and namespaces, and a property's name may differ from its element (ddate writes
' date). An array property marked only with XmlArrayItem is written inside a wrapper element named
' after the property, so renaming such a property changes the XML. An array marked with XmlElement
' instead repeats its element with no wrapper. Data nests from MD_DataIdentification down through
' citations, parties, contacts, keywords, constraints and maintenance, ending in gco_ and gmd_
' values.
Imports System.Xml
Imports System.Xml.Serialization

''' <summary>
''' A plain record whose root sits in no namespace, unlike the gmd classes below; its three public
''' fields are written as child elements named Name, FileName and IntensityMeasure.
''' </summary>
<System.Xml.Serialization.XmlRoot([Namespace]:="", IsNullable:=False), _
 System.Xml.Serialization.XmlType(AnonymousType:=True), _
 System.Serializable(), System.ComponentModel.DesignerCategory("code")> _
Public Class StructuralItem
    ''' <summary>
    ''' A null string here is left out of the XML instead of being written as an empty element.
    ''' </summary>
    Public Name As String
    Public FileName As String
    ''' <summary>
    ''' As a value type this field is always written, so an item whose measure was never set
    ''' serializes as 0 rather than being omitted.
    ''' </summary>
    Public IntensityMeasure As Integer
End Class

''' <summary>
''' A single responsible party with its contacts and role codes. Its own XmlRoot lets it be
''' serialized alone in the gmd namespace, and the same type is nested under MD_Contact,
''' CI_citedResponsibleParty and MD_DataIdentification.pointOfContact.
''' </summary>
<System.Xml.Serialization.XmlType(AnonymousType:=True, [Namespace]:="http://www.isotc211.org/2005/gmd"), _
 System.Xml.Serialization.XmlRoot([Namespace]:="http://www.isotc211.org/2005/gmd", IsNullable:=False), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class CI_ResponsibleParty

    ''' <summary>
    ''' Each of the three name members is optional on output: a null value drops its element rather
    ''' than emitting an empty one.
    ''' </summary>
    Private individualNameField As gco_CharacterString

    Private organisationNameField As gco_CharacterString

    Private positionNameField As gco_CharacterString

    ''' <summary>
    ''' With no XmlArray attribute on the property, this array is written as a contactInfo wrapper
    ''' holding one CI_Contact element per entry. A null array writes nothing, an empty array writes
    ''' an empty wrapper, and null entries are skipped because the item is marked not nullable.
    ''' </summary>
    Private contactInfoField() As CI_Contact

    Private roleField() As gmd_Code

    <System.Xml.Serialization.XmlElementAttribute("individualName")> _
    Public Property individualName() As gco_CharacterString
        Get
            Return Me.individualNameField
        End Get
        Set(value As gco_CharacterString)
            Me.individualNameField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("organisationName")> _
    Public Property organisationName() As gco_CharacterString
        Get
            Return Me.organisationNameField
        End Get
        Set(value As gco_CharacterString)
            Me.organisationNameField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("positionName")> _
    Public Property positionName() As gco_CharacterString
        Get
            Return Me.positionNameField
        End Get
        Set(value As gco_CharacterString)
            Me.positionNameField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlArrayItemAttribute("CI_Contact", GetType(CI_Contact), IsNullable:=False)> _
    Public Property contactInfo() As CI_Contact()
        Get
            Return Me.contactInfoField
        End Get
        Set(value As CI_Contact())
            Me.contactInfoField = value
        End Set
    End Property

    ''' <summary>
    ''' The roles come out as a role wrapper containing CI_RoleCode elements. This item attribute
    ''' does not set IsNullable, unlike the contactInfo item above.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("CI_RoleCode", GetType(gmd_Code))> _
    Public Property role() As gmd_Code()
        Get
            Return Me.roleField
        End Get
        Set(value As gmd_Code())
            Me.roleField = value
        End Set
    End Property
End Class


''' <summary>
''' Contact details for one party. It carries no XmlRoot and is reached through
''' CI_ResponsibleParty.contactInfo, where each entry becomes a CI_Contact element.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.isotc211.org/2005/gmd")> _
Public Class CI_Contact

    Private phoneField() As CI_ContactPhone

    Private addressField() As CI_ContactAddress

    Private onlineResourceField() As CI_ContactOnlineResource

    Private contactInstructionsField As gco_CharacterString

    ''' <summary>
    ''' Each of the three arrays gets a wrapper named after its property (phone, address,
    ''' onlineResource), holding CI_Telephone, CI_Address and CI_OnlineResource items. So the XML
    ''' item names differ from the VB class names CI_ContactPhone, CI_ContactAddress and
    ''' CI_ContactOnlineResource, and only the attribute strings tie them together.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("CI_Telephone", GetType(CI_ContactPhone), IsNullable:=False)> _
    Public Property phone() As CI_ContactPhone()
        Get
            Return Me.phoneField
        End Get
        Set(value As CI_ContactPhone())
            Me.phoneField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlArrayItemAttribute("CI_Address", GetType(CI_ContactAddress), IsNullable:=False)> _
    Public Property address() As CI_ContactAddress()
        Get
            Return Me.addressField
        End Get
        Set(value As CI_ContactAddress())
            Me.addressField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlArrayItemAttribute("CI_OnlineResource", GetType(CI_ContactOnlineResource), IsNullable:=False)> _
    Public Property onlineResource() As CI_ContactOnlineResource()
        Get
            Return Me.onlineResourceField
        End Get
        Set(value As CI_ContactOnlineResource())
            Me.onlineResourceField = value
        End Set
    End Property

    ''' <summary>
    ''' Contact instructions are a single optional string element, so there is no wrapper or item
    ''' name as with the arrays above.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("contactInstructions")> _
    Public Property contactInstructions() As gco_CharacterString
        Get
            Return Me.contactInstructionsField
        End Get
        Set(value As gco_CharacterString)
            Me.contactInstructionsField = value
        End Set
    End Property
End Class

''' <summary>
''' Unlike the wrapped arrays in CI_Contact, voice and facsimile put XmlElement on arrays. Two voice
''' numbers therefore come out as two sibling voice elements with no wrapper, and a null or empty
''' array writes nothing at all.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.isotc211.org/2005/gmd")> _
Public Class CI_ContactPhone

    Private voiceField() As gco_CharacterString

    Private facsimileField() As gco_CharacterString

    <System.Xml.Serialization.XmlElementAttribute("voice")> _
    Public Property voice() As gco_CharacterString()
        Get
            Return Me.voiceField
        End Get
        Set(value As gco_CharacterString())
            Me.voiceField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("facsimile")> _
    Public Property facsimile() As gco_CharacterString()
        Get
            Return Me.facsimileField
        End Get
        Set(value As gco_CharacterString())
            Me.facsimileField = value
        End Set
    End Property
End Class

''' <summary>
''' Every address part is a repeatable array written as sibling elements without a wrapper. For
''' example, two deliveryPoint entries give two deliveryPoint elements, and one city entry gives a
''' single city element.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.isotc211.org/2005/gmd")> _
Public Class CI_ContactAddress

    Private deliveryPointField() As gco_CharacterString

    Private cityField() As gco_CharacterString

    Private administrativeAreaField() As gco_CharacterString

    Private postalCodeField() As gco_CharacterString

    Private countryField() As gco_CharacterString

    Private electronicMailAddressField() As gco_CharacterString

    <System.Xml.Serialization.XmlElementAttribute("deliveryPoint")> _
    Public Property deliveryPoint() As gco_CharacterString()
        Get
            Return Me.deliveryPointField
        End Get
        Set(value As gco_CharacterString())
            Me.deliveryPointField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("city")> _
    Public Property city() As gco_CharacterString()
        Get
            Return Me.cityField
        End Get
        Set(value As gco_CharacterString())
            Me.cityField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("administrativeArea")> _
    Public Property administrativeArea() As gco_CharacterString()
        Get
            Return Me.administrativeAreaField
        End Get
        Set(value As gco_CharacterString())
            Me.administrativeAreaField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("postalCode")> _
    Public Property postalCode() As gco_CharacterString()
        Get
            Return Me.postalCodeField
        End Get
        Set(value As gco_CharacterString())
            Me.postalCodeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("country")> _
    Public Property country() As gco_CharacterString()
        Get
            Return Me.countryField
        End Get
        Set(value As gco_CharacterString())
            Me.countryField = value
        End Set
    End Property

    ''' <summary>
    ''' The mail address sits in the address block, not in CI_ContactPhone or the online resource,
    ''' and repeats in the same unwrapped way as the other parts.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("electronicMailAddress")> _
    Public Property electronicMailAddress() As gco_CharacterString()
        Get
            Return Me.electronicMailAddressField
        End Get
        Set(value As gco_CharacterString())
            Me.electronicMailAddressField = value
        End Set
    End Property
End Class

''' <summary>
''' A single online resource. Its name and description use different value types from protocol, and
''' the nested XML of each element follows the member's declared type, so changing a type here
''' changes what is written.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.isotc211.org/2005/gmd")> _
Public Class CI_ContactOnlineResource

    Private linkageField As gmd_URL

    Private protocolField As gco_CharacterString

    Private nameField As gco_CharacterString_NF

    Private descriptionField As gco_StringNil_NF

    Private functionField() As gmd_Code

    ''' <summary>
    ''' The link is a single gmd_URL element named linkage; a null value omits it.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("linkage")> _
    Public Property linkage() As gmd_URL
        Get
            Return Me.linkageField
        End Get
        Set(value As gmd_URL)
            Me.linkageField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("protocol")> _
    Public Property protocol() As gco_CharacterString
        Get
            Return Me.protocolField
        End Get
        Set(value As gco_CharacterString)
            Me.protocolField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("name")> _
    Public Property name() As gco_CharacterString_NF
        Get
            Return Me.nameField
        End Get
        Set(value As gco_CharacterString_NF)
            Me.nameField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("description")> _
    Public Property description() As gco_StringNil_NF
        Get
            Return Me.descriptionField
        End Get
        Set(value As gco_StringNil_NF)
            Me.descriptionField = value
        End Set
    End Property

    ''' <summary>
    ''' The brackets let the reserved word Function serve as a property name. The XML still uses a
    ''' function wrapper holding CI_OnLineFunctionCode items.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("CI_OnLineFunctionCode", GetType(gmd_Code))> _
    Public Property [function]() As gmd_Code()
        Get
            Return Me.functionField
        End Get
        Set(value As gmd_Code())
            Me.functionField = value
        End Set
    End Property
End Class

''' <summary>
''' A one-member wrapper that places a CI_ResponsibleParty element inside this contact element. A
''' null party leaves this element empty.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.isotc211.org/2005/gmd")> _
Public Class MD_Contact

    Private cI_ResponsiblePartyField As CI_ResponsibleParty


    <System.Xml.Serialization.XmlElementAttribute("CI_ResponsibleParty")> _
    Public Property CI_ResponsibleParty() As CI_ResponsibleParty
        Get
            Return Me.cI_ResponsiblePartyField
        End Get
        Set(value As CI_ResponsibleParty)
            Me.cI_ResponsiblePartyField = value
        End Set
    End Property

End Class



''' <summary>
''' This class is written under the element name MD_FeatureCatalogueDescription when reached through
''' MD_ContentInfo, because that property's XmlElement sets the name, not this class name.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.isotc211.org/2005/gmd")> _
Public Class FeatureCatalogueDescription

    ''' <summary>
    ''' A single gco_Boolean element named includedWithDataset; a null value omits the element.
    ''' </summary>
    Private includedWithDatasetField As gco_Boolean

    Private featureTypesField As gco_LocalName

    Private featureCatalogueCitationField() As CI_Citation

    <System.Xml.Serialization.XmlElementAttribute("includedWithDataset")> _
    Public Property includedWithDataset() As gco_Boolean
        Get
            Return Me.includedWithDatasetField
        End Get
        Set(value As gco_Boolean)
            Me.includedWithDatasetField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("featureTypes")> _
    Public Property featureTypes() As gco_LocalName
        Get
            Return Me.featureTypesField
        End Get
        Set(value As gco_LocalName)
            Me.featureTypesField = value
        End Set
    End Property

    ''' <summary>
    ''' The citations are written as a featureCatalogueCitation wrapper with one CI_Citation item
    ''' each, and null entries are skipped.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("CI_Citation", GetType(CI_Citation), IsNullable:=False)> _
    Public Property featureCatalogueCitation() As CI_Citation()
        Get
            Return Me.featureCatalogueCitationField
        End Get
        Set(value As CI_Citation())
            Me.featureCatalogueCitationField = value
        End Set
    End Property
End Class

''' <summary>
''' A citation. Its own XmlRoot lets it be serialized alone in the gmd namespace, and it is reused
''' by FeatureCatalogueDescription, MD_DataIdentification.citation and MD_Keywords.thesaurusName.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.isotc211.org/2005/gmd"), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.isotc211.org/2005/gmd", IsNullable:=False), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class CI_Citation

    Private titleField As gco_CharacterString

    Private dateField() As CI_Date

    Private editionField As gco_CharacterString

    ''' <summary>
    ''' In this jagged array each outer entry is one identifier, and each inner entry is one code
    ''' belonging to it.
    ''' </summary>
    Private identifierField()() As gco_CharacterString_NF

    Private citedResponsiblePartyField() As CI_citedResponsibleParty

    <System.Xml.Serialization.XmlElementAttribute("title")> _
    Public Property title() As gco_CharacterString
        Get
            Return Me.titleField
        End Get
        Set(value As gco_CharacterString)
            Me.titleField = value
        End Set
    End Property

    ''' <summary>
    ''' The brackets let the reserved word Date be used as the property name; the output is a date
    ''' wrapper holding CI_Date items.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("CI_Date", GetType(CI_Date), IsNullable:=False)> _
    Public Property [date]() As CI_Date()
        Get
            Return Me.dateField
        End Get
        Set(value As CI_Date())
            Me.dateField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("edition")> _
    Public Property edition() As gco_CharacterString
        Get
            Return Me.editionField
        End Get
        Set(value As gco_CharacterString)
            Me.editionField = value
        End Set
    End Property

    ''' <summary>
    ''' The two item attributes map the two array levels. Level 0 writes each inner array as an
    ''' MD_Identifier element, and level 1 writes each string as a code element, giving identifier,
    ''' then MD_Identifier, then code. For example, arrays of two values and one value give two
    ''' MD_Identifier elements with two and one code children.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("code", GetType(gco_CharacterString_NF), IsNullable:=False, NestingLevel:=1), _
     System.Xml.Serialization.XmlArrayItemAttribute("MD_Identifier", GetType(gco_CharacterString_NF()), IsNullable:=False)> _
    Public Property identifier() As gco_CharacterString_NF()()
        Get
            Return Me.identifierField
        End Get
        Set(value As gco_CharacterString_NF()())
            Me.identifierField = value
        End Set
    End Property

    ''' <summary>
    ''' XmlElement is used here rather than an item attribute, so each entry becomes its own
    ''' citedResponsibleParty element with no wrapper, and null entries are skipped.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("citedResponsibleParty", GetType(CI_citedResponsibleParty), IsNullable:=False)> _
    Public Property citedResponsibleParty() As CI_citedResponsibleParty()
        Get
            Return Me.citedResponsiblePartyField
        End Get
        Set(value As CI_citedResponsibleParty())
            Me.citedResponsiblePartyField = value
        End Set
    End Property

End Class

''' <summary>
''' A date paired with its date-type codes, written as a CI_Date item inside a citation's date
''' wrapper.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.isotc211.org/2005/gmd")> _
Public Class CI_Date

    Private ddateField As gco_Date

    Private dateTypeField() As gmd_Code

    ''' <summary>
    ''' The property is named ddate, but the element is still written and read as date. Renaming the
    ''' property leaves the XML unchanged, while editing this attribute string does not.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("date")> _
    Public Property ddate() As gco_Date
        Get
            Return Me.ddateField
        End Get
        Set(value As gco_Date)
            Me.ddateField = value
        End Set
    End Property

    ''' <summary>
    ''' The codes go in a dateType wrapper as CI_DateTypeCode items.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("CI_DateTypeCode", GetType(gmd_Code))> _
    Public Property dateType() As gmd_Code()
        Get
            Return Me.dateTypeField
        End Get
        Set(value As gmd_Code())
            Me.dateTypeField = value
        End Set
    End Property

End Class

''' <summary>
''' Used as the content of each citedResponsibleParty element. Because XmlElement is on an array,
''' several parties come out as sibling CI_ResponsibleParty elements, and a null array leaves the
''' element empty.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.isotc211.org/2005/gmd")> _
Public Class CI_citedResponsibleParty

    Private citedResponsiblePartyField() As CI_ResponsibleParty

    <System.Xml.Serialization.XmlElementAttribute("CI_ResponsibleParty", GetType(CI_ResponsibleParty), IsNullable:=False)> _
    Public Property CI_ResponsibleParty() As CI_ResponsibleParty()
        Get
            Return Me.citedResponsiblePartyField
        End Get
        Set(value As CI_ResponsibleParty())
            Me.citedResponsiblePartyField = value
        End Set
    End Property


End Class


''' <summary>
''' A one-member wrapper whose only effect is to write its FeatureCatalogueDescription under the
''' element name MD_FeatureCatalogueDescription.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.isotc211.org/2005/gmd")> _
Public Class MD_ContentInfo

    Private mD_FeatureCatalogueDescriptionField As FeatureCatalogueDescription


    <System.Xml.Serialization.XmlElementAttribute("MD_FeatureCatalogueDescription")> _
    Public Property MD_FeatureCatalogueDescription() As FeatureCatalogueDescription
        Get
            Return Me.mD_FeatureCatalogueDescriptionField
        End Get
        Set(value As FeatureCatalogueDescription)
            Me.mD_FeatureCatalogueDescriptionField = value
        End Set
    End Property
End Class

''' <summary>
''' Security constraints. useLimitation here is a single element, unlike the repeatable
''' useLimitation items held by MD_Constraints.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.isotc211.org/2005/gmd")> _
Public Class MD_SecurityConstraints

    Private useLimitationField As gco_CharacterString_NF

    Private classificationField() As gmd_Code

    Private userNoteField As gco_CharacterString

    <System.Xml.Serialization.XmlElementAttribute("useLimitation")> _
    Public Property useLimitation() As gco_CharacterString_NF
        Get
            Return Me.useLimitationField
        End Get
        Set(value As gco_CharacterString_NF)
            Me.useLimitationField = value
        End Set
    End Property

    ''' <summary>
    ''' The classification codes are written as a classification wrapper holding
    ''' MD_ClassificationCode items.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("MD_ClassificationCode", GetType(gmd_Code))> _
    Public Property classification() As gmd_Code()
        Get
            Return Me.classificationField
        End Get
        Set(value As gmd_Code())
            Me.classificationField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("userNote")> _
    Public Property userNote() As gco_CharacterString
        Get
            Return Me.userNoteField
        End Get
        Set(value As gco_CharacterString)
            Me.userNoteField = value
        End Set
    End Property
End Class

''' <summary>
''' Legal constraints. Its own XmlRoot lets it be serialized alone, and it is also nested in
''' MD_Constraints and repeated in MD_DataIdentification.resourceConstraints.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.isotc211.org/2005/gmd"), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.isotc211.org/2005/gmd", IsNullable:=False)> _
Public Class MD_LegalConstraints

    ''' <summary>
    ''' A single otherConstraints element using the gco_StringNil type, which differs from the type
    ''' used for useLimitation below.
    ''' </summary>
    Private otherConstraintsField As gco_StringNil

    Private useLimitationField As gco_CharacterString_NF

    Private accessConstraintsField() As gmd_Code

    Private useConstraintsField() As gmd_Code

    <System.Xml.Serialization.XmlElementAttribute("otherConstraints")> _
    Public Property otherConstraints() As gco_StringNil
        Get
            Return Me.otherConstraintsField
        End Get
        Set(value As gco_StringNil)
            Me.otherConstraintsField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("useLimitation")> _
    Public Property useLimitation() As gco_CharacterString_NF
        Get
            Return Me.useLimitationField
        End Get
        Set(value As gco_CharacterString_NF)
            Me.useLimitationField = value
        End Set
    End Property

    ''' <summary>
    ''' Both code arrays use the same item name, MD_RestrictionCode. Only the wrapper, taken from
    ''' the property name (accessConstraints or useConstraints), tells them apart when read back, so
    ''' neither property can be renamed without changing the XML.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("MD_RestrictionCode", GetType(gmd_Code))> _
    Public Property accessConstraints() As gmd_Code()
        Get
            Return Me.accessConstraintsField
        End Get
        Set(value As gmd_Code())
            Me.accessConstraintsField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlArrayItemAttribute("MD_RestrictionCode", GetType(gmd_Code))> _
    Public Property useConstraints() As gmd_Code()
        Get
            Return Me.useConstraintsField
        End Get
        Set(value As gmd_Code())
            Me.useConstraintsField = value
        End Set
    End Property
End Class

''' <summary>
''' Groups optional security and legal constraint blocks with a list of use limitations. A null
''' block omits its element.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.isotc211.org/2005/gmd")> _
Public Class MD_Constraints

    Private mD_SecurityConstraintsField As MD_SecurityConstraints

    Private mD_LegalConstraintsField As MD_LegalConstraints

    Private mD_ConstraintsField() As gco_CharacterString_NF

    <System.Xml.Serialization.XmlElementAttribute("MD_SecurityConstraints")> _
    Public Property MD_SecurityConstraints() As MD_SecurityConstraints
        Get
            Return Me.mD_SecurityConstraintsField
        End Get
        Set(value As MD_SecurityConstraints)
            Me.mD_SecurityConstraintsField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("MD_LegalConstraints")> _
    Public Property MD_LegalConstraints() As MD_LegalConstraints
        Get
            Return Me.mD_LegalConstraintsField
        End Get
        Set(value As MD_LegalConstraints)
            Me.mD_LegalConstraintsField = value
        End Set
    End Property

    ''' <summary>
    ''' There is no XmlArray attribute, so the wrapper element takes the property name and is
    ''' written as a, with useLimitation items inside. Renaming the property renames that element in
    ''' every document written or read.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("useLimitation", GetType(gco_CharacterString_NF), IsNullable:=False)> _
    Public Property a() As gco_CharacterString_NF()
        Get
            Return Me.mD_ConstraintsField
        End Get
        Set(value As gco_CharacterString_NF())
            Me.mD_ConstraintsField = value
        End Set
    End Property
End Class


''' <summary>
''' Identification info for one resource. It aggregates citations, descriptive text, contacts,
''' graphics, keywords, constraints, character set, topic, extents, language and maintenance, and it
''' mixes wrapped arrays with unwrapped repeated elements.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.isotc211.org/2005/gmd")> _
Public Class MD_DataIdentification

    Private citationField() As CI_Citation

    Private abstractField As gco_CharacterString

    Private purposeField As gco_CharacterString

    Private creditField As gco_CharacterString

    Private pointOfContactField() As CI_ResponsibleParty

    Private graphicOverviewField() As MD_BrowseGraphic

    Private descriptiveKeywordsField() As MD_KeyWords_List

    Private resourceConstraintsField() As MD_LegalConstraints

    Private characterSetField As MD_CharacterSet

    Private topicCategoryField As gmd_TopicCategoryCode

    Private extentField() As EX_Extent

    Private supplementalInformationField As gco_CharacterString

    Private languageField() As Language

    Private metadataMaintenanceField As MD_MaintenanceInformation


    ''' <summary>
    ''' Citations sit in a citation wrapper as CI_Citation items, each of which can carry its own
    ''' dates, identifiers and cited parties.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("CI_Citation", GetType(CI_Citation), IsNullable:=False)> _
    Public Property citation() As CI_Citation()
        Get
            Return Me.citationField
        End Get
        Set(value As CI_Citation())
            Me.citationField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("abstract")> _
    Public Property abstract() As gco_CharacterString
        Get
            Return Me.abstractField
        End Get
        Set(value As gco_CharacterString)
            Me.abstractField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("purpose")> _
    Public Property purpose() As gco_CharacterString
        Get
            Return Me.purposeField
        End Get
        Set(value As gco_CharacterString)
            Me.purposeField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("credit")> _
    Public Property credit() As gco_CharacterString
        Get
            Return Me.creditField
        End Get
        Set(value As gco_CharacterString)
            Me.creditField = value
        End Set
    End Property

    ''' <summary>
    ''' Contacts are written as a pointOfContact wrapper of CI_ResponsibleParty items; null entries
    ''' are skipped.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("CI_ResponsibleParty", GetType(CI_ResponsibleParty), IsNullable:=False)> _
    Public Property pointOfContact() As CI_ResponsibleParty()
        Get
            Return Me.pointOfContactField
        End Get
        Set(value As CI_ResponsibleParty())
            Me.pointOfContactField = value
        End Set
    End Property

    ''' <summary>
    ''' Graphics are written as a graphicOverview wrapper of MD_BrowseGraphic items.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("MD_BrowseGraphic", GetType(MD_BrowseGraphic), IsNullable:=False)> _
    Public Property graphicOverview() As MD_BrowseGraphic()
        Get
            Return Me.graphicOverviewField
        End Get
        Set(value As MD_BrowseGraphic())
            Me.graphicOverviewField = value
        End Set
    End Property

    ''' <summary>
    ''' Each MD_KeyWords_List entry becomes its own descriptiveKeywords element with no wrapper, and
    ''' that element's content is the list's MD_Keywords elements.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("descriptiveKeywords", GetType(MD_KeyWords_List), IsNullable:=False)> _
    Public Property descriptiveKeywords() As MD_KeyWords_List()
        Get
            Return Me.descriptiveKeywordsField
        End Get
        Set(value As MD_KeyWords_List())
            Me.descriptiveKeywordsField = value
        End Set
    End Property

    ''' <summary>
    ''' Legal constraints are written as a resourceConstraints wrapper of MD_LegalConstraints items,
    ''' so no MD_SecurityConstraints block can appear here.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("MD_LegalConstraints", GetType(MD_LegalConstraints), IsNullable:=False)> _
    Public Property resourceConstraints() As MD_LegalConstraints()
        Get
            Return Me.resourceConstraintsField
        End Get
        Set(value As MD_LegalConstraints())
            Me.resourceConstraintsField = value
        End Set
    End Property

    ''' <summary>
    ''' Each Language entry becomes its own language element with no wrapper around the group.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("language", GetType(Language))> _
    Public Property language() As Language()
        Get
            Return Me.languageField
        End Get
        Set(value As Language())
            Me.languageField = value
        End Set
    End Property

    ''' <summary>
    ''' MD_CharacterSet can carry a gco:nilReason attribute, so this element may be written with
    ''' that attribute even when it holds no code.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("characterSet")> _
    Public Property characterSet() As MD_CharacterSet
        Get
            Return Me.characterSetField
        End Get
        Set(value As MD_CharacterSet)
            Me.characterSetField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("topicCategory")> _
    Public Property topicCategory() As gmd_TopicCategoryCode
        Get
            Return Me.topicCategoryField
        End Get
        Set(value As gmd_TopicCategoryCode)
            Me.topicCategoryField = value
        End Set
    End Property

    ''' <summary>
    ''' Extents are written as an extent wrapper of EX_Extent items.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("EX_Extent", GetType(EX_Extent), IsNullable:=False)> _
    Public Property extent() As EX_Extent()
        Get
            Return Me.extentField
        End Get
        Set(value As EX_Extent())
            Me.extentField = value
        End Set
    End Property


    <System.Xml.Serialization.XmlElementAttribute("supplementalInformation")> _
    Public Property supplementalInformation() As gco_CharacterString
        Get
            Return Me.supplementalInformationField
        End Get
        Set(value As gco_CharacterString)
            Me.supplementalInformationField = value
        End Set
    End Property

    ''' <summary>
    ''' The element is named MD_MaintenanceInformation rather than metadataMaintenance, so the
    ''' maintenance block appears under its type name directly inside this element.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("MD_MaintenanceInformation")> _
    Public Property metadataMaintenance() As MD_MaintenanceInformation
        Get
            Return Me.metadataMaintenanceField
        End Get
        Set(value As MD_MaintenanceInformation)
            Me.metadataMaintenanceField = value
        End Set
    End Property
End Class


''' <summary>
''' The content of one descriptiveKeywords element. The field is named descriptiveKeywordsField, but
''' only the property and its attribute shape the XML, which is a run of sibling MD_Keywords
''' elements.
''' </summary>
<System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.isotc211.org/2005/gmd"), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class MD_KeyWords_List

    Private descriptiveKeywordsField() As MD_Keywords

    <System.Xml.Serialization.XmlElementAttribute("MD_Keywords", GetType(MD_Keywords), IsNullable:=False)> _
    Public Property MD_Keywords() As MD_Keywords()
        Get
            Return Me.descriptiveKeywordsField
        End Get
        Set(value As MD_Keywords())
            Me.descriptiveKeywordsField = value
        End Set
    End Property

End Class

''' <summary>
''' One language entry. CharacterString is placed in the gco namespace, while LanguageCode stays in
''' the gmd namespace of the class.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.isotc211.org/2005/gmd")> _
Public Class Language

    Private languageStringField As String

    Private languageCodeField() As gmd_Code

    ''' <summary>
    ''' Only the namespace is set, so the element name defaults to the property name
    ''' CharacterString, qualified by gco rather than gmd.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute([Namespace]:="http://www.isotc211.org/2005/gco")> _
    Public Property CharacterString() As String
        Get
            Return Me.languageStringField
        End Get
        Set(value As String)
            Me.languageStringField = value
        End Set
    End Property

    ''' <summary>
    ''' XmlElement on an array writes one LanguageCode element per code, with no wrapper.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("LanguageCode", GetType(gmd_Code))> _
    Public Property LanguageCode() As gmd_Code()
        Get
            Return Me.languageCodeField
        End Get
        Set(value As gmd_Code())
            Me.languageCodeField = value
        End Set
    End Property

End Class

''' <summary>
''' Maintenance details: a note, frequency codes and the next update date.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.isotc211.org/2005/gmd")> _
Public Class MD_MaintenanceInformation

    Private maintenanceNoteField As gco_CharacterString

    Private maintenanceAndUpdateFrequencyField() As gmd_Code

    Private dateOfNextUpdateField As gco_Date

    <System.Xml.Serialization.XmlElementAttribute("maintenanceNote")> _
    Public Property maintenanceNote() As gco_CharacterString
        Get
            Return Me.maintenanceNoteField
        End Get
        Set(value As gco_CharacterString)
            Me.maintenanceNoteField = value
        End Set
    End Property

    ''' <summary>
    ''' Frequency codes are written as a maintenanceAndUpdateFrequency wrapper of
    ''' MD_MaintenanceFrequencyCode items.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("MD_MaintenanceFrequencyCode", GetType(gmd_Code))> _
    Public Property maintenanceAndUpdateFrequency() As gmd_Code()
        Get
            Return Me.maintenanceAndUpdateFrequencyField
        End Get
        Set(value As gmd_Code())
            Me.maintenanceAndUpdateFrequencyField = value
        End Set
    End Property

    ''' <summary>
    ''' dateOfNextUpdate is written as an element named date, the same element name CI_Date uses for
    ''' its value. Readers tell the two apart only by the parent element.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("date")> _
    Public Property dateOfNextUpdate() As gco_Date
        Get
            Return Me.dateOfNextUpdateField
        End Get
        Set(value As gco_Date)
            Me.dateOfNextUpdateField = value
        End Set
    End Property

End Class


''' <summary>
''' A browse graphic described by two optional string elements, fileName and fileType; a null member
''' omits its element.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.isotc211.org/2005/gmd")> _
Public Class MD_BrowseGraphic

    Private fileNameField As gco_CharacterString

    Private fileTypeField As gco_CharacterString

    <System.Xml.Serialization.XmlElementAttribute("fileName")> _
    Public Property fileName() As gco_CharacterString
        Get
            Return Me.fileNameField
        End Get
        Set(value As gco_CharacterString)
            Me.fileNameField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("fileType")> _
    Public Property fileType() As gco_CharacterString
        Get
            Return Me.fileTypeField
        End Get
        Set(value As gco_CharacterString)
            Me.fileTypeField = value
        End Set
    End Property

End Class

''' <summary>
''' One keyword group. The keywords repeat without a wrapper, while type and thesaurusName each use
''' a wrapper named after the property.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.isotc211.org/2005/gmd")> _
Public Class MD_Keywords


    Private keywordField() As gco_CharacterString

    Private typeField() As gmd_Code

    Private thesaurusNameField() As CI_Citation

    ''' <summary>
    ''' Each keyword becomes a sibling keyword element; a null or empty array writes none.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("keyword")> _
    Public Property keyword() As gco_CharacterString()
        Get
            Return Me.keywordField
        End Get
        Set(value As gco_CharacterString())
            Me.keywordField = value
        End Set
    End Property

    ''' <summary>
    ''' The brackets let the name Type serve as the property; the XML is a type wrapper of
    ''' MD_KeywordTypeCode items.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("MD_KeywordTypeCode", GetType(gmd_Code))> _
    Public Property [type]() As gmd_Code()
        Get
            Return Me.typeField
        End Get
        Set(value As gmd_Code())
            Me.typeField = value
        End Set
    End Property

    ''' <summary>
    ''' Thesaurus citations are written as a thesaurusName wrapper of CI_Citation items.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("CI_Citation", GetType(CI_Citation), IsNullable:=False)> _
    Public Property thesaurusName() As CI_Citation()
        Get
            Return Me.thesaurusNameField
        End Get
        Set(value As CI_Citation())
            Me.thesaurusNameField = value
        End Set
    End Property

End Class

''' <summary>
''' A character set element that can carry either codes or a gco:nilReason attribute.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.1"), _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://www.isotc211.org/2005/gmd")> _
Public Class MD_CharacterSet

    Private mD_CharacterSetCodeField() As gmd_Code

    Private nilReasonField As String

    ''' <summary>
    ''' Because IsNullable is True, a null entry in the array is written as an MD_CharacterSetCode
    ''' element marked xsi:nil instead of being dropped.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("MD_CharacterSetCode", IsNullable:=True)> _
    Public Property MD_CharacterSetCode() As gmd_Code()
        Get
            Return Me.mD_CharacterSetCodeField
        End Get
        Set(value As gmd_Code())
            Me.mD_CharacterSetCodeField = value
        End Set
    End Property

    ''' <summary>
    ''' The attribute is qualified in the gco namespace, so it is written as gco:nilReason on the
    ''' characterSet element; a null string omits the attribute.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified, [Namespace]:="http://www.isotc211.org/2005/gco")> _
    Public Property nilReason() As String
        Get
            Return Me.nilReasonField
        End Get
        Set(value As String)
            Me.nilReasonField = value
        End Set
    End Property

End Class
