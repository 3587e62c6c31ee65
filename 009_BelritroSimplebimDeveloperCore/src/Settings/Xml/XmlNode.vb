Imports System.Collections.Generic
Imports System.Xml.Serialization

Namespace Settings.Xml

    ''' <summary>
    ''' Represents the core element of the document object model for the 
    ''' stored settings; each element contains a key and value and a list 
    ''' of eventual child nodes. The root node is an exception as it does
    ''' not contain a value.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class XmlNode

#Region "PROPERTIES"

        <System.Xml.Serialization.XmlAttribute(AttributeName:="Key")>
        Public Key As String

        <System.Xml.Serialization.XmlAttribute(AttributeName:="Link")>
        Public Link As String

        <XmlArray("Values")>
        <XmlArrayItem(GetType(TextValue), ElementName:="TextValue")>
        <XmlArrayItem(GetType(StringListValue), ElementName:="StringListValue")>
        <XmlArrayItem(GetType(StringValue), ElementName:="StringValue")>
        <XmlArrayItem(GetType(ImageValue), ElementName:="ImageValue")>
        <XmlArrayItem(GetType(GuidValue), ElementName:="GuidValue")>
        <XmlArrayItem(GetType(ArgbValue), ElementName:="ArgbValue")>
        <XmlArrayItem(GetType(UriValue), ElementName:="UriValue")>
        <XmlArrayItem(GetType(BooleanValue), ElementName:="BooleanValue")>
        <XmlArrayItem(GetType(DoubleValue), ElementName:="DoubleValue")>
        <XmlArrayItem(GetType(IntegerValue), ElementName:="IntegerValue")>
        <XmlArrayItem(GetType(IntegerListValue), ElementName:="IntegerListValue")>
        Public Values As List(Of XmlValueBase)

        <XmlArray("Nodes")>
        <XmlArrayItem(GetType(XmlNode), ElementName:="Node")>
        Public Nodes As List(Of XmlNode)

#End Region

#Region "CONSTRUCTOR"

        ''' <summary>
        ''' Constructor.
        ''' </summary>
        Friend Sub New(ByVal linkValue As String)

            Me.Link = linkValue

        End Sub

        ''' <summary>
        ''' Constructor.
        ''' </summary>
        Friend Sub New()

            Me.Nodes = New List(Of XmlNode)()
            Me.Values = New List(Of XmlValueBase)()

        End Sub

#End Region

#Region "PUBLIC METHODS"

        Public Function ShouldSerializeValues() As Boolean
            Return Me.Values IsNot Nothing AndAlso Me.Values.Count > 0
        End Function

        Public Function ShouldSerializeNodes() As Boolean
            Return Me.Nodes IsNot Nothing AndAlso Me.Nodes.Count > 0
        End Function

#End Region

    End Class

End Namespace
