' Holds one named numeric value with a description. Each string is exposed twice: a read/write
' property hidden from property grids, and a read-only property that returns the same field.
Imports System.Xml.Serialization

Public Class Parameter
    Private mvarName As String = ""
    Private mvarValue As Double = 0
    Private mvarDesc As String = ""


    ''' <summary>
    ''' This parameterless constructor keeps instances creatable without arguments, because
    ''' declaring the three-argument constructor removes the implicit default one.
    ''' </summary>
    Public Sub New()
        mvarName = ""
        mvarValue = 0
        mvarDesc = ""
    End Sub

    Public Sub New(newName As String, newValue As Double, newDesc As String)
        mvarName = newName
        mvarValue = newValue
        mvarDesc = newDesc
    End Sub

    ''' <summary>
    ''' Being read-only, this shows the name in a property grid without allowing edits, and
    ''' XmlSerializer skips it; the hidden Name property carries the value both ways.
    ''' </summary>
    ReadOnly Property ParameterName() As String
        Get
            Return mvarName
        End Get
    End Property

    <System.ComponentModel.Browsable(False)>
    Public Property Name() As String
        Get
            Return mvarName
        End Get
        Set(ByVal value As String)
            mvarName = value
        End Set
    End Property

    Public Property Value() As Double
        Get
            Return mvarValue
        End Get
        Set(value As Double)
            mvarValue = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)>
    Public Property Desc() As String
        Get
            Return mvarDesc
        End Get
        Set(ByVal value As String)
            mvarDesc = value
        End Set
    End Property

    ReadOnly Property Description() As String
        Get
            Return mvarDesc
        End Get
    End Property

End Class
