' Defines XML data holders that XmlSerializer maps to and from elements. They hold flat lists of
' boolean, double and time-of-day values, and a rule that assigns a named group to a category
' through a string operator. The classes hold no logic: each property only reads or writes its
' backing field, so all mapping comes from the serialization attributes. Each class is an
' anonymous type with its own root element named after the class.
Option Explicit On
Option Infer Off
Option Strict On


Namespace Xml
  ''' <summary>
  ''' With no XmlArray wrapper the array is flattened, so each entry becomes its own BoolVal child
  ''' directly under the root. For example, {True, False} writes two BoolVal elements holding true
  ''' and false.
  ''' </summary>
  <System.Serializable(), _
  System.Diagnostics.DebuggerStepThrough(), _
  System.ComponentModel.DesignerCategory("code"), _
  System.Xml.Serialization.XmlType(AnonymousType:=True), _
  System.Xml.Serialization.XmlRoot(Namespace:="", IsNullable:=False), _
  System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.7.3081.0")> _
  Public Class BooleanValues

    Private itemsField() As Boolean

    <System.Xml.Serialization.XmlElementAttribute("BoolVal")> _
    Public Property Items() As Boolean()
      Get
        Return Me.itemsField
      End Get
      Set(ByVal value As Boolean())
        Me.itemsField = value
      End Set
    End Property
  End Class

  <System.Serializable(), _
  System.Diagnostics.DebuggerStepThrough(), _
  System.ComponentModel.DesignerCategory("code"), _
  System.Xml.Serialization.XmlType(AnonymousType:=True), _
  System.Xml.Serialization.XmlRoot(Namespace:="", IsNullable:=False), _
  System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.7.3081.0")> _
  Public Class MeasureValues

    Private itemsField() As Double

    Private unitTypeField As MeasureValuesUnitType

    ''' <summary>
    ''' This follows the serializer's Specified convention. UnitType is written only while this flag
    ''' is True, and reading a document sets it True when the UnitType attribute is present.
    ''' </summary>
    Private unitTypeFieldSpecified As Boolean

    Private unitSymbolField As String

    ''' <summary>
    ''' Each double becomes a DblVal child in the invariant XML number format, so 2.5 is written as
    ''' 2.5 whatever the machine culture.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("DblVal")> _
    Public Property Items() As Double()
      Get
        Return Me.itemsField
      End Get
      Set(ByVal value As Double())
        Me.itemsField = value
      End Set
    End Property

    ''' <summary>
    ''' An enum always holds a value, so an unset UnitType still carries the enum's zero member, and
    ''' only UnitTypeSpecified tells a real unit from that. If UnitType is assigned without setting
    ''' UnitTypeSpecified to True, the attribute is dropped on save.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property UnitType() As MeasureValuesUnitType
      Get
        Return Me.unitTypeField
      End Get
      Set(ByVal value As MeasureValuesUnitType)
        Me.unitTypeField = value
      End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property UnitTypeSpecified() As Boolean
      Get
        Return Me.unitTypeFieldSpecified
      End Get
      Set(ByVal value As Boolean)
        Me.unitTypeFieldSpecified = value
      End Set
    End Property

    ''' <summary>
    ''' A Nothing symbol writes no UnitSymbol attribute, and a missing attribute reads back as
    ''' Nothing.
    ''' </summary>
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

  <System.Serializable(), _
  System.Diagnostics.DebuggerStepThrough(), _
  System.ComponentModel.DesignerCategory("code"), _
  System.Xml.Serialization.XmlType(AnonymousType:=True), _
  System.Xml.Serialization.XmlRoot(Namespace:="", IsNullable:=False), _
  System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.7.3081.0")> _
  Public Class TimeOfDayValues

    Private itemsField() As Date

    ''' <summary>
    ''' The time data type writes only the time-of-day part of each Date, so any date component set
    ''' in code is lost through a save and reload.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("TODVal", DataType:="time")> _
    Public Property Items() As Date()
      Get
        Return Me.itemsField
      End Get
      Set(ByVal value As Date())
        Me.itemsField = value
      End Set
    End Property
  End Class

  ''' <summary>
  ''' Serialized as a single element whose three attributes name the group, the StringOperator and
  ''' the category key or name. A Nothing string omits its attribute.
  ''' </summary>
  <System.Serializable(), _
  System.Diagnostics.DebuggerStepThrough(), _
  System.ComponentModel.DesignerCategory("code"), _
  System.Xml.Serialization.XmlType(AnonymousType:=True), _
  System.Xml.Serialization.XmlRoot(Namespace:="", IsNullable:=False), _
  System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.7.3081.0")> _
  Public Class AssignGroupToCategory

    Private groupNameField As String

    Private operatorField As StringOperator

    Private categoryKeyOrNameField As String

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property GroupName() As String
      Get
        Return Me.groupNameField
      End Get
      Set(ByVal value As String)
        Me.groupNameField = value
      End Set
    End Property

    ''' <summary>
    ''' The brackets are needed because Operator is a Visual Basic keyword, but the XML attribute is
    ''' still named Operator. It has no Specified flag or default, so it is always written, as the
    ''' enum's zero member if never set.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property [Operator]() As StringOperator
      Get
        Return Me.operatorField
      End Get
      Set(ByVal value As StringOperator)
        Me.operatorField = value
      End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property CategoryKeyOrName() As String
      Get
        Return Me.categoryKeyOrNameField
      End Get
      Set(ByVal value As String)
        Me.categoryKeyOrNameField = value
      End Set
    End Property
  End Class

End Namespace
