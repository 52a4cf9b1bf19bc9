' ISO 19139 character strings that may stand empty (gco:CharacterString child), used by the metadata classes.
Imports System.Xml.Serialization

<System.Serializable(), XmlType(AnonymousType:=True, Namespace:="http://www.isotc211.org/2005/gmd")>
Public Class gco_StringNil
    <XmlElement(Namespace:="http://www.isotc211.org/2005/gco")>
    Public Property CharacterString As String
End Class

<System.Serializable(), XmlType(AnonymousType:=True, Namespace:="http://www.isotc211.org/2005/gmd")>
Public Class gco_StringNil_NF
    <XmlElement(Namespace:="http://www.isotc211.org/2005/gco")>
    Public Property CharacterString As String
End Class
