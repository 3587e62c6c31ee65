' Defines the root object that XmlSerializer reads and writes for a settings file: a Settings
' element in a fixed XML namespace holding a Values list and a Nodes list. Values is polymorphic,
' and its attributes give each concrete value class its own element name.
Imports Belritro.Simplebim.Developer.Settings
Imports System.Xml.Serialization

Namespace Settings.Xml

    <XmlRoot("Settings", Namespace:="http://www.belritro.com/simplebim.developer/settings/1.0", IsNullable:=False)> _
    Public Class XmlFile

        ''' <summary>
        ''' Each XmlArrayItem pairs a value class with an element name. For example, a BooleanValue
        ''' is written as a BooleanValue element and recreated as that class when read. An item of
        ''' an unlisted type makes serialization fail.
        ''' </summary>
        <XmlArray("Values")>
        <XmlArrayItem(GetType(GuidValue), ElementName:="GuidValue")>
        <XmlArrayItem(GetType(BooleanValue), ElementName:="BooleanValue")>
        <XmlArrayItem(GetType(ImageValue), ElementName:="ImageValue")>
        <XmlArrayItem(GetType(UriValue), ElementName:="UriValue")>
        <XmlArrayItem(GetType(ArgbValue), ElementName:="ArgbValue")>
        <XmlArrayItem(GetType(TextValue), ElementName:="TextValue")>
        <XmlArrayItem(GetType(StringValue), ElementName:="StringValue")>
        <XmlArrayItem(GetType(StringListValue), ElementName:="StringListValue")>
        <XmlArrayItem(GetType(DoubleValue), ElementName:="DoubleValue")>
        <XmlArrayItem(GetType(IntegerListValue), ElementName:="IntegerListValue")>
        <XmlArrayItem(GetType(IntegerValue), ElementName:="IntegerValue")>
        Public Values As List(Of XmlValueBase)

        <XmlArray("Nodes")>
        <XmlArrayItem(GetType(XmlNode), ElementName:="Node")>
        Public Nodes As List(Of XmlNode)

        ''' <summary>
        ''' Both lists start empty, so callers can add to them without null checks.
        ''' </summary>
        Friend Sub New()
            Nodes = New List(Of XmlNode)
            Values = New List(Of XmlValueBase)
        End Sub

    End Class

End Namespace
