' Written for the build: the xsd classes of the .sbt template format that the other Xml files name
' (TemplateInfo.vb's TemplateItems list, TemplateXmlParser.Designer.vb, TemplateResouces.vb,
' simplebim.Core.object.query.vb) and
' XmlEngine reads, with only the members XmlEngine uses; shaped after BasicTypes.vb and the
' Add*/ApplyEnrichmentTable* enums in Enumerations.vb.
Imports System.Xml.Serialization

Namespace Xml

  ''' <summary>
  ''' Each entry of Items is written as its own StrVal element directly inside the parent, with no
  ''' wrapping array element. An empty or Nothing array writes no StrVal elements.
  ''' </summary>
  <System.Serializable(), XmlType(AnonymousType:=True), XmlRoot(Namespace:="", IsNullable:=False)>
  Public Class StringValues
    <XmlElement("StrVal")>
    Public Property Items() As String()
  End Class

  <System.Serializable(), XmlType(AnonymousType:=True), XmlRoot(Namespace:="", IsNullable:=False)>
  Public Class AddProperty
    ''' <summary>
    ''' Reference-type attributes are left out when Nothing. The enum-typed attributes such as
    ''' TargetType are value types, so they are always written, by member name, and read back by
    ''' name.
    ''' </summary>
    <XmlAttribute()> Public Property TargetKeyOrName() As String
    <XmlAttribute()> Public Property TargetType() As AddPropertyTargetType
    <XmlAttribute()> Public Property IdentityKeyOrName() As String
    <XmlAttribute()> Public Property PropertyType() As AddPropertyPropertyType
    <XmlAttribute()> Public Property AggregationType() As AddPropertyAggregationType
    <XmlAttribute()> Public Property UnitSymbol() As String
  End Class

  <System.Serializable(), XmlType(AnonymousType:=True), XmlRoot(Namespace:="", IsNullable:=False)>
  Public Class AddOrRemoveIdentity
    <XmlAttribute()> Public Property Action() As AddOrRemoveIdentityAction
    <XmlAttribute()> Public Property TargetType() As AddOrRemoveIdentityTargetType
  End Class

  <System.Serializable(), XmlType(AnonymousType:=True), XmlRoot(Namespace:="", IsNullable:=False)>
  Public Class ApplyEnrichmentTable
    <XmlAttribute()> Public Property TargetKeyOrName() As String
    <XmlAttribute()> Public Property TargetType() As ApplyEnrichmentTableTargetType
    ''' <summary>
    ''' Having no XmlAttribute, this is read and written as a child element named
    ''' EnrichmentMatchColumn.
    ''' </summary>
    Public Property EnrichmentMatchColumn() As EnrichmentMatchColumn
    ''' <summary>
    ''' The columns sit inside one EnrichmentValueColumns wrapper element, with an
    ''' EnrichmentValueColumn child for each entry. IsNullable False means a Nothing entry is left
    ''' out rather than written as a nil element.
    ''' </summary>
    <XmlArrayItem("EnrichmentValueColumn", IsNullable:=False)>
    Public Property EnrichmentValueColumns() As EnrichmentValueColumn()
  End Class

  <System.Serializable(), XmlType(AnonymousType:=True)>
  Public Class EnrichmentMatchColumn
    <XmlAttribute()> Public Property IdentityKeyOrName() As String
    <XmlAttribute()> Public Property MatchOperator() As StringOperator
    <XmlAttribute()> Public Property MatchCaseSensitive() As Boolean
    <XmlElement("StringValues")> Public Property Item() As StringValues
  End Class

  <System.Serializable(), XmlType(AnonymousType:=True), XmlRoot(Namespace:="", IsNullable:=False)>
  Public Class EnrichmentValueColumn
    <XmlAttribute()> Public Property IdentityKeyOrName() As String
    <XmlAttribute()> Public Property IsInfoColumn() As Boolean
    ''' <summary>
    ''' On reading, the child element's name chooses the type placed in Item; for example, a
    ''' DoubleValues element yields a DoubleValues object. On writing, Item's runtime type chooses
    ''' the element name, and a type not listed here makes serialization fail.
    ''' </summary>
    <XmlElement("BooleanValues", GetType(BooleanValues)),
     XmlElement("DateTimeValues", GetType(DateTimeValues)),
     XmlElement("DateValues", GetType(DateValues)),
     XmlElement("DoubleValues", GetType(DoubleValues)),
     XmlElement("IntegerValues", GetType(IntegerValues)),
     XmlElement("MeasureValues", GetType(MeasureValues)),
     XmlElement("StringValues", GetType(StringValues)),
     XmlElement("TimeOfDayValues", GetType(TimeOfDayValues))>
    Public Property Item() As Object
  End Class

  <System.Serializable(), XmlType(AnonymousType:=True), XmlRoot(Namespace:="", IsNullable:=False)>
  Public Class AddGroupCategory
    <XmlAttribute()> Public Property Key() As String
    <XmlAttribute()> Public Property Name() As String
    <XmlAttribute()> Public Property ParentKeyOrName() As String
  End Class

  <System.Serializable(), XmlType(AnonymousType:=True), XmlRoot(Namespace:="", IsNullable:=False)>
  Public Class StringValueQueryItem
    <XmlElement("StringValues")> Public Property Item() As StringValues
    ''' <summary>
    ''' The brackets only escape the VB keyword; the XML attribute is still named Operator.
    ''' </summary>
    <XmlAttribute()> Public Property [Operator]() As StringOperator
    <XmlAttribute()> Public Property CaseSensitive() As Boolean
  End Class

  <System.Serializable(), XmlType(AnonymousType:=True), XmlRoot(Namespace:="", IsNullable:=False)>
  Public Class MeasureValueQueryItem
    <XmlElement("DoubleValues")> Public Property Item() As DoubleValues
    <XmlAttribute()> Public Property [Operator]() As NumericOperator
    ''' <summary>
    ''' Decimals and Tolerance are value types, so both are always written, with 0 when never set.
    ''' </summary>
    <XmlAttribute()> Public Property Decimals() As Integer
    <XmlAttribute()> Public Property Tolerance() As Double
    <XmlAttribute()> Public Property Unit() As String
  End Class

End Namespace
