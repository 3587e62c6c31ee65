' Defines XML shapes for IFC property and quantity definitions. A base type names a property set,
' a property and an optional IFC value type. A derived type adds where the property is added and
' how its values are typed, aggregated and measured, and a sibling type names a quantity set and
' quantity. Both DefineIfcPropertySetPropertyType and DefineIfcQuantitySetPropertyType build on
' DefineIdentityType, so every serialized instance carries the identity members plus its own
' attributes. DefaultValue settings govern only which attributes are omitted on write, never the
' initial field values.
Option Explicit On
Option Infer Off
Option Strict On


Namespace Xml
  ''' <summary>
  ''' The class is anonymous with its own root element. A document rooted here holds the inherited
  ''' property-set attributes and the five attributes below on one element.
  ''' </summary>
  <System.Serializable(), _
  System.Diagnostics.DebuggerStepThrough(), _
  System.ComponentModel.DesignerCategory("code"), _
  System.Xml.Serialization.XmlType(AnonymousType:=True), _
  System.Xml.Serialization.XmlRoot(Namespace:="", IsNullable:=False), _
  System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.7.3081.0")> _
  Public Class DefineAndAddIfcPropertySetProperty
    Inherits DefineIfcPropertySetPropertyType

    ''' <summary>
    ''' Works with TargetType to name what the property is added to. The value may be a key or a
    ''' name, and nothing in this class tells which.
    ''' </summary>
    Private targetKeyOrNameField As String

    Private targetTypeField As DefineAndAddIfcPropertySetPropertyTargetType

    Private propertyTypeField As String

    Private aggregationTypeField As DefineAndAddIfcPropertySetPropertyAggregationType

    Private unitSymbolField As String

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property TargetKeyOrName() As String
      Get
        Return Me.targetKeyOrNameField
      End Get
      Set(ByVal value As String)
        Me.targetKeyOrNameField = value
      End Set
    End Property

    ''' <summary>
    ''' The serializer drops TargetType when it equals Instance, so a missing attribute stands for
    ''' Instance. The field itself is not initialized to Instance; it starts at the enum's zero
    ''' member.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    <System.ComponentModel.DefaultValueAttribute(DefineAndAddIfcPropertySetPropertyTargetType.Instance)> _
    Public Property TargetType() As DefineAndAddIfcPropertySetPropertyTargetType
      Get
        Return Me.targetTypeField
      End Get
      Set(ByVal value As DefineAndAddIfcPropertySetPropertyTargetType)
        Me.targetTypeField = value
      End Set
    End Property

    ''' <summary>
    ''' This is free text rather than an enum, so the serializer accepts any string here.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property PropertyType() As String
      Get
        Return Me.propertyTypeField
      End Get
      Set(ByVal value As String)
        Me.propertyTypeField = value
      End Set
    End Property

    ''' <summary>
    ''' The same omission rule as TargetType applies: a value of ItemValue is not written. A
    ''' document without the attribute leaves the field at the enum's zero member, which is
    ''' ItemValue only if the two coincide.
    ''' </summary>
    <System.ComponentModel.DefaultValueAttribute(DefineAndAddIfcPropertySetPropertyAggregationType.ItemValue), _
    System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property AggregationType() As DefineAndAddIfcPropertySetPropertyAggregationType
      Get
        Return Me.aggregationTypeField
      End Get
      Set(ByVal value As DefineAndAddIfcPropertySetPropertyAggregationType)
        Me.aggregationTypeField = value
      End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property UnitSymbol() As String
      Get
        Return Me.unitSymbolField
      End Get
      Set(ByVal value As String)
        Me.unitSymbolField = value
      End Set
    End Property
  End Class

  ''' <summary>
  ''' This is a named, non-anonymous type, so it can serve as a base class. Serialized as the root,
  ''' it is written as DefineIfcPropertySetProperty rather than under its class name.
  ''' </summary>
  <System.Serializable(), _
  System.Diagnostics.DebuggerStepThrough(), _
  System.ComponentModel.DesignerCategory("code"), _
  System.Xml.Serialization.XmlRoot("DefineIfcPropertySetProperty", Namespace:="", IsNullable:=False), _
  System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.7.3081.0")> _
  Public Class DefineIfcPropertySetPropertyType
    Inherits DefineIdentityType

    Private propertySetNameField As String

    Private propertyNameField As String

    Private ifcTypeField As DefineIfcPropertySetPropertyTypeIfcType

    ''' <summary>
    ''' This follows the Specified pattern. IfcType is written only while this flag is True, and
    ''' reading an IfcType attribute sets it True. Assigning IfcType alone leaves the attribute out
    ''' of the next save.
    ''' </summary>
    Private ifcTypeFieldSpecified As Boolean

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property PropertySetName() As String
      Get
        Return Me.propertySetNameField
      End Get
      Set(ByVal value As String)
        Me.propertySetNameField = value
      End Set
    End Property

    ''' <summary>
    ''' A PropertyName of "Auto" is omitted on write, yet a missing attribute reads back as Nothing.
    ''' So a name of "Auto" that is saved and reloaded returns as Nothing.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    <System.ComponentModel.DefaultValueAttribute("Auto")> _
    Public Property PropertyName() As String
      Get
        Return Me.propertyNameField
      End Get
      Set(ByVal value As String)
        Me.propertyNameField = value
      End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property IfcType() As DefineIfcPropertySetPropertyTypeIfcType
      Get
        Return Me.ifcTypeField
      End Get
      Set(ByVal value As DefineIfcPropertySetPropertyTypeIfcType)
        Me.ifcTypeField = value
      End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property IfcTypeSpecified() As Boolean
      Get
        Return Me.ifcTypeFieldSpecified
      End Get
      Set(ByVal value As Boolean)
        Me.ifcTypeFieldSpecified = value
      End Set
    End Property
  End Class

  ''' <summary>
  ''' Mirrors the property-set type for quantities, with root element DefineIfcQuantitySetProperty
  ''' and the attributes QuantitySetName and QuantityName. It has no IFC type and no defaults, so
  ''' Nothing names just omit their attributes.
  ''' </summary>
  <System.Serializable(), _
  System.Diagnostics.DebuggerStepThrough(), _
  System.ComponentModel.DesignerCategory("code"), _
  System.Xml.Serialization.XmlRoot("DefineIfcQuantitySetProperty", Namespace:="", IsNullable:=False), _
  System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.7.3081.0")> _
  Public Class DefineIfcQuantitySetPropertyType
    Inherits DefineIdentityType

    Private quantitySetNameField As String

    Private quantityNameField As String


    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property QuantitySetName() As String
      Get
        Return Me.quantitySetNameField
      End Get
      Set(ByVal value As String)
        Me.quantitySetNameField = value
      End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property QuantityName() As String
      Get
        Return Me.quantityNameField
      End Get
      Set(ByVal value As String)
        Me.quantityNameField = value
      End Set
    End Property

  End Class

End Namespace
