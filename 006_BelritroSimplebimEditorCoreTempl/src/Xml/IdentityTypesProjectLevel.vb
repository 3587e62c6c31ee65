' Describes identity definitions for XmlSerializer. DefineIdentity adds a wrapped list of
' key/value metadata to the members it inherits from DefineIdentityType, and MetadataItem holds
' one entry as two attributes. DefineIdentitySource records a source by key, name, definition
' level and two URIs. The classes only store values; names, wrapping and omission rules come from
' the serialization attributes. Where no explicit name is given, the property name becomes the XML
' name, so renaming such a property changes the XML.
Option Explicit On
Option Infer Off
Option Strict On


Imports Belritro.Simplebim.Editor.Core.Template.Xml
Imports System.Xml.Serialization


Namespace Xml
  ''' <summary>
  ''' Because it derives from DefineIdentityType, a serialized instance carries the inherited
  ''' members alongside Metadata under one DefineIdentity root element.
  ''' </summary>
  <System.Serializable(), _
  System.Diagnostics.DebuggerStepThrough(), _
  System.ComponentModel.DesignerCategory("code"), _
  System.Xml.Serialization.XmlType(AnonymousType:=True), _
  System.Xml.Serialization.XmlRoot(Namespace:="", IsNullable:=False), _
  System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.7.3081.0")> _
  Public Class DefineIdentity
    Inherits DefineIdentityType

    Private metadataField() As MetadataItem

    ''' <summary>
    ''' XmlArrayItem wraps the list, so two entries produce a Metadata element containing two
    ''' MetadataItem elements, each with Key and Value attributes. With IsNullable False, a Nothing
    ''' entry is skipped rather than written as a nil element. A Nothing array writes no Metadata
    ''' element.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute("MetadataItem", IsNullable:=False)> _
    Public Property Metadata() As MetadataItem()
      Get
        Return Me.metadataField
      End Get
      Set(ByVal value As MetadataItem())
        Me.metadataField = value
      End Set
    End Property
  End Class

  <System.Serializable(), _
  System.Diagnostics.DebuggerStepThrough(), _
  System.ComponentModel.DesignerCategory("code"), _
  System.Xml.Serialization.XmlType(AnonymousType:=True), _
  System.Xml.Serialization.XmlRoot(Namespace:="", IsNullable:=False), _
  System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.7.3081.0")> _
  Public Class MetadataItem

    Private keyField As String

    Private valueField As String

    ''' <summary>
    ''' Key and Value are attributes rather than element text, so a Nothing key or value simply
    ''' lacks its attribute and reads back as Nothing. Duplicate keys are not checked here.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property Key() As String
      Get
        Return Me.keyField
      End Get
      Set(ByVal value As String)
        Me.keyField = value
      End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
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
  ''' Every member is an attribute, so an instance serializes as one DefineIdentitySource element
  ''' with no children.
  ''' </summary>
  <System.Serializable(), _
  System.Diagnostics.DebuggerStepThrough(), _
  System.ComponentModel.DesignerCategory("code"), _
  System.Xml.Serialization.XmlType(AnonymousType:=True), _
  System.Xml.Serialization.XmlRoot(Namespace:="", IsNullable:=False), _
  System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.7.3081.0")> _
  Public Class DefineIdentitySource

    Private keyField As String

    Private nameField As String

    Private definitionLevelField As DefineIdentitySourceDefinitionLevel

    Private definitionURLField As String

    Private baseURLField As String

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property Key() As String
      Get
        Return Me.keyField
      End Get
      Set(ByVal value As String)
        Me.keyField = value
      End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property Name() As String
      Get
        Return Me.nameField
      End Get
      Set(ByVal value As String)
        Me.nameField = value
      End Set
    End Property

    ''' <summary>
    ''' DefaultValue only makes the serializer omit the attribute when the level equals Undefined.
    ''' It does not initialize the field, so a missing attribute leaves the enum's zero member,
    ''' which is Undefined only if that member is zero.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    <System.ComponentModel.DefaultValueAttribute(DefineIdentitySourceDefinitionLevel.Undefined)> _
    Public Property DefinitionLevel() As DefineIdentitySourceDefinitionLevel
      Get
        Return Me.definitionLevelField
      End Get
      Set(ByVal value As DefineIdentitySourceDefinitionLevel)
        Me.definitionLevelField = value
      End Set
    End Property

    ''' <summary>
    ''' anyURI types both URL attributes as xs:anyURI in the schema, while the values stay plain
    ''' strings here. Nothing in this class parses or resolves them or ties BaseURL to
    ''' DefinitionURL.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="anyURI")> _
    Public Property DefinitionURL() As String
      Get
        Return Me.definitionURLField
      End Get
      Set(ByVal value As String)
        Me.definitionURLField = value
      End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="anyURI")> _
    Public Property BaseURL() As String
      Get
        Return Me.baseURLField
      End Get
      Set(ByVal value As String)
        Me.baseURLField = value
      End Set
    End Property
  End Class

End Namespace
