' Describes the XML form of object queries, which XmlSerializer reads into and writes from these
' classes. An ObjectQueryItems element combines child query items under its Logic attribute and
' can contain further ObjectQueryItems, so a query forms a tree. The leaves include matches by
' identity, by group, by an expression string and by property value. For a property value,
' PropertyValueQueryItem pairs the property keys or names with a ValueQueryItem that holds one
' typed value test. The classes keep no state beyond their fields and do no validation.
' SetPropertyValueType and DefineIdentityType are separate named types that the query tree shown
' here does not reference.
Imports System.Xml.Serialization

Namespace Xml
    ''' <summary>
    ''' An anonymous type with an XmlRoot in the empty namespace lets an instance be serialized as a
    ''' root &lt;ObjectQueryItems&gt; element in no namespace, as well as nested inside another
    ''' query.
    ''' </summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.7.3081.0"), _
Global.System.SerializableAttribute(), _
Global.System.Xml.Serialization.XmlTypeAttribute([AnonymousType]:=True), _
Global.System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False), _
Global.System.Diagnostics.DebuggerStepThroughAttribute(), _
Global.System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class ObjectQueryItems
        ''' <summary>
        ''' The serializer picks each child's element name from the runtime type of the entry and
        ''' keeps array order; for example an entry holding a GroupQueryItem is written as
        ''' &lt;GroupQueryItem&gt;, and an ObjectQueryItems entry nests a whole sub-query with its
        ''' own Logic.
        ''' </summary>
        <Global.System.Xml.Serialization.XmlElementAttribute("ObjectIdentityQueryItem", GetType(ObjectIdentityQueryItem)), _
        Global.System.Xml.Serialization.XmlElementAttribute("ObjectQueryItems", GetType(ObjectQueryItems)), _
        Global.System.Xml.Serialization.XmlElementAttribute("PropertyValueQueryItem", GetType(PropertyValueQueryItem)), _
        Global.System.Xml.Serialization.XmlElementAttribute("ObjectClassificationQueryItem", GetType(Object)), _
        Global.System.Xml.Serialization.XmlElementAttribute("GroupQueryItem", GetType(GroupQueryItem)), _
        Global.System.Xml.Serialization.XmlElementAttribute("ExpressionQueryItem", GetType(ExpressionQueryItem))> _
        Public Property Items() As Object()

        ''' <summary>
        ''' Written as an attribute on every instance because the enum has no matching Specified
        ''' property or default value; when the attribute is missing on read, the property keeps the
        ''' enum's default value.
        ''' </summary>
        <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property Logic() As ObjectQueryItemsLogic

    End Class

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.7.3081.0"), _
    Global.System.SerializableAttribute(), _
    Global.System.Xml.Serialization.XmlTypeAttribute([AnonymousType]:=True), _
    Global.System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False), _
    Global.System.Diagnostics.DebuggerStepThroughAttribute(), _
    Global.System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class ExpressionQueryItem

        Private expressionField As String

        ''' <summary>
        ''' The expression is kept as raw attribute text; nothing in these classes parses or checks
        ''' it.
        ''' </summary>
        <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property Expression() As String
            Get
                Return Me.expressionField
            End Get
            Set(ByVal value As String)
                Me.expressionField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Unlike the query classes it carries no XmlRoot or AnonymousType, so it is a named XML type
    ''' whose element name comes from the member that holds it.
    ''' </summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.7.3081.0"), _
        Global.System.SerializableAttribute(), _
        Global.System.Diagnostics.DebuggerStepThroughAttribute(), _
        Global.System.ComponentModel.DesignerCategoryAttribute("code")> _
        Public Class SetPropertyValueType

        Private actionField As SetPropertyValueTypeAction

        Private propertyKeyOrNameField As String

        ''' <summary>
        ''' As with Logic, this enum attribute is always written, while PropertyKeyOrName is left
        ''' out when Nothing.
        ''' </summary>
        <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property Action() As SetPropertyValueTypeAction
            Get
                Return Me.actionField
            End Get
            Set(ByVal value As SetPropertyValueTypeAction)
                Me.actionField = value
            End Set
        End Property

        <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property PropertyKeyOrName() As String
            Get
                Return Me.propertyKeyOrNameField
            End Get
            Set(ByVal value As String)
                Me.propertyKeyOrNameField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' XmlInclude registers the two derived types so that a member typed as DefineIdentityType can
    ''' hold either one; the serializer then marks the element with xsi:type to record which
    ''' subclass to create on read.
    ''' </summary>
    <Global.System.Xml.Serialization.XmlInclude(GetType(DefineIfcQuantitySetPropertyType))> _
    <Global.System.Xml.Serialization.XmlInclude(GetType(DefineIfcPropertySetPropertyType))> _
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.7.3081.0"), _
        Global.System.SerializableAttribute(), _
        Global.System.Diagnostics.DebuggerStepThroughAttribute(), _
        Global.System.ComponentModel.DesignerCategoryAttribute("code")> _
        Public Class DefineIdentityType

        Private identitySourceKeyField As String

        Private identityKeyField As String

        Private nameField As String

        Private descriptionField As String

        Private referenceField As String

        <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property IdentitySourceKey() As String
            Get
                Return Me.identitySourceKeyField
            End Get
            Set(ByVal value As String)
                Me.identitySourceKeyField = value
            End Set
        End Property

        ''' <summary>
        ''' DefaultValue tells the serializer to omit the attribute when the value equals "Auto",
        ''' but the field starts as Nothing and an absent attribute sets nothing on read, so "Auto"
        ''' written out comes back as Nothing.
        ''' </summary>
        <Global.System.Xml.Serialization.XmlAttributeAttribute(), _
        Global.System.ComponentModel.DefaultValueAttribute("Auto")> _
        Public Property IdentityKey() As String
            Get
                Return Me.identityKeyField
            End Get
            Set(ByVal value As String)
                Me.identityKeyField = value
            End Set
        End Property

        <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set(ByVal value As String)
                Me.nameField = value
            End Set
        End Property

        <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property Description() As String
            Get
                Return Me.descriptionField
            End Get
            Set(ByVal value As String)
                Me.descriptionField = value
            End Set
        End Property

        ''' <summary>
        ''' Typed as xs:anyURI in the XML schema sense while held here as a plain String.
        ''' </summary>
        <Global.System.Xml.Serialization.XmlAttributeAttribute(DataType:="anyURI")> _
        Public Property Reference() As String
            Get
                Return Me.referenceField
            End Get
            Set(ByVal value As String)
                Me.referenceField = value
            End Set
        End Property
    End Class

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.7.3081.0"), _
    Global.System.SerializableAttribute(), _
    Global.System.Xml.Serialization.XmlTypeAttribute([AnonymousType]:=True), _
    Global.System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False), _
    Global.System.Diagnostics.DebuggerStepThroughAttribute(), _
    Global.System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class ObjectIdentityQueryItem

        Private itemField As IdentityKeysOrNames

        ''' <summary>
        ''' Holds one &lt;IdentityKeysOrNames&gt; child; the same class also serves as the first
        ''' child of PropertyValueQueryItem.
        ''' </summary>
        <Global.System.Xml.Serialization.XmlElementAttribute("IdentityKeysOrNames")> _
        Public Property Item() As IdentityKeysOrNames
            Get
                Return Me.itemField
            End Get
            Set(ByVal value As IdentityKeysOrNames)
                Me.itemField = value
            End Set
        End Property
    End Class

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.7.3081.0"), _
    Global.System.SerializableAttribute(), _
    Global.System.Xml.Serialization.XmlTypeAttribute([AnonymousType]:=True), _
    Global.System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False), _
    Global.System.Diagnostics.DebuggerStepThroughAttribute(), _
    Global.System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class IdentityKeysOrNames

        Private itemsField() As String

        ''' <summary>
        ''' Each string becomes a separate &lt;StrVal&gt; child whose text is the key or name, in
        ''' array order; a Nothing array writes no children.
        ''' </summary>
        <Global.System.Xml.Serialization.XmlElementAttribute("StrVal")> _
        Public Property Items() As String()
            Get
                Return Me.itemsField
            End Get
            Set(ByVal value() As String)
                Me.itemsField = value
            End Set
        End Property
    End Class

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.7.3081.0"), _
    Global.System.SerializableAttribute(), _
    Global.System.Xml.Serialization.XmlTypeAttribute([AnonymousType]:=True), _
    Global.System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False), _
    Global.System.Diagnostics.DebuggerStepThroughAttribute(), _
    Global.System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class PropertyValueQueryItem

        Private identityKeysOrNamesField As IdentityKeysOrNames

        Private valueQueryItemField As ValueQueryItem

        ''' <summary>
        ''' Without XmlElement attributes these two properties serialize as child elements named
        ''' after the properties, in declaration order: the identities first, then the value test.
        ''' Either one left as Nothing is left out.
        ''' </summary>
        Public Property IdentityKeysOrNames() As IdentityKeysOrNames
            Get
                Return Me.identityKeysOrNamesField
            End Get
            Set(ByVal value As IdentityKeysOrNames)
                Me.identityKeysOrNamesField = value
            End Set
        End Property

        Public Property ValueQueryItem() As ValueQueryItem
            Get
                Return Me.valueQueryItemField
            End Get
            Set(ByVal value As ValueQueryItem)
                Me.valueQueryItemField = value
            End Set
        End Property
    End Class

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.7.3081.0"), _
    Global.System.SerializableAttribute(), _
    Global.System.Xml.Serialization.XmlTypeAttribute([AnonymousType]:=True), _
    Global.System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False), _
    Global.System.Diagnostics.DebuggerStepThroughAttribute(), _
    Global.System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class ValueQueryItem

        Private itemField As Object

        ''' <summary>
        ''' Holds exactly one value test whose element name is chosen by runtime type; for example
        ''' Item set to a BooleanValueQueryItem is written as &lt;BooleanValueQueryItem&gt;, and
        ''' reading that element creates that class.
        ''' </summary>
        <Global.System.Xml.Serialization.XmlElementAttribute("DoubleValueQueryItem", GetType(DoubleValueQueryItem)), _
        Global.System.Xml.Serialization.XmlElementAttribute("IntegerValueQueryItem", GetType(IntegerValueQueryItem)), _
        Global.System.Xml.Serialization.XmlElementAttribute("DateTimeValueQueryItem", GetType(DateTimeValueQueryItem)), _
        Global.System.Xml.Serialization.XmlElementAttribute("BooleanValueQueryItem", GetType(BooleanValueQueryItem)), _
        Global.System.Xml.Serialization.XmlElementAttribute("StringValueQueryItem", GetType(StringValueQueryItem)), _
        Global.System.Xml.Serialization.XmlElementAttribute("DateValueQueryItem", GetType(DateValueQueryItem)), _
        Global.System.Xml.Serialization.XmlElementAttribute("LogicalValueQueryItem", GetType(LogicalValueQueryItem)), _
        Global.System.Xml.Serialization.XmlElementAttribute("MeasureValueQueryItem", GetType(MeasureValueQueryItem))> _
        Public Property Item() As Object
            Get
                Return Me.itemField
            End Get
            Set(ByVal value As Object)
                Me.itemField = value
            End Set
        End Property
    End Class

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.7.3081.0"), _
    Global.System.SerializableAttribute(), _
    Global.System.Xml.Serialization.XmlTypeAttribute([AnonymousType]:=True), _
    Global.System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False), _
    Global.System.Diagnostics.DebuggerStepThroughAttribute(), _
    Global.System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class BooleanValueQueryItem

        Private operatorField As LogicalOperator

        Private valueField As Boolean

        Private valueFieldSpecified As Boolean

        ''' <summary>
        ''' The operator attribute is always written, even when Value is left out.
        ''' </summary>
        <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property [Operator]() As LogicalOperator
            Get
                Return Me.operatorField
            End Get
            Set(ByVal value As LogicalOperator)
                Me.operatorField = value
            End Set
        End Property

        ''' <summary>
        ''' XmlSerializer writes the Value attribute only while ValueSpecified is True and sets
        ''' ValueSpecified to True when it reads the attribute. This setter does not touch
        ''' ValueSpecified, so a caller setting Value must set ValueSpecified as well. For example,
        ''' Value = True with ValueSpecified left False writes no Value attribute, and the item
        ''' reads back with Value False.
        ''' </summary>
        <Global.System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property Value() As Boolean
            Get
                Return Me.valueField
            End Get
            Set(ByVal value As Boolean)
                Me.valueField = value
            End Set
        End Property

        ''' <summary>
        ''' XmlIgnore keeps this flag out of the XML; it only records whether Value was present.
        ''' </summary>
        <Global.System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property ValueSpecified() As Boolean
            Get
                Return Me.valueFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.valueFieldSpecified = value
            End Set
        End Property
    End Class

End Namespace
