' Gives the XmlSerializer shape of an AddGroup element. Its attributes are a group name and type,
' parent group and category references, a temporary flag and a guid, and it has one
' ObjectQueryItems child element.
Namespace Xml

    ''' <summary>
    ''' AddGroup appears in TemplateItems.Items under the element name AddGroup, so it can sit among
    ''' other rule elements at any nesting level.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.7.3081.0"),
     System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True),
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)>
    Public Class AddGroup

        Private itemField As ObjectQueryItems

        Private nameField As String

        Private groupTypeField As AddGroupGroupType

        Private parentNameField As String

        Private parentCategoryKeyOrNameField As String

        Private categoryKeyOrNameField As String

        Private isTemporaryField As Boolean

        Private guidField As String

        ''' <summary>
        ''' Serialized as a child element named ObjectQueryItems rather than Item. When the property
        ''' is Nothing, the element is left out.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("ObjectQueryItems")>
        Public Property Item() As ObjectQueryItems
            Get
                Return Me.itemField
            End Get
            Set
                Me.itemField = Value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = Value
            End Set
        End Property

        ''' <summary>
        ''' The enum is written by member name and, with no DefaultValue, always appears. A document
        ''' value that matches no AddGroupGroupType member makes deserialization fail.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property GroupType() As AddGroupGroupType
            Get
                Return Me.groupTypeField
            End Get
            Set
                Me.groupTypeField = Value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property ParentName() As String
            Get
                Return Me.parentNameField
            End Get
            Set
                Me.parentNameField = Value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property ParentCategoryKeyOrName() As String
            Get
                Return Me.parentCategoryKeyOrNameField
            End Get
            Set
                Me.parentCategoryKeyOrNameField = Value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property CategoryKeyOrName() As String
            Get
                Return Me.categoryKeyOrNameField
            End Get
            Set
                Me.categoryKeyOrNameField = Value
            End Set
        End Property

        ''' <summary>
        ''' Because of DefaultValue(False), the attribute is written only when IsTemporary is True,
        ''' and a missing attribute reads as False.
        ''' </summary>
        <System.ComponentModel.DefaultValueAttribute(False),
     System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property IsTemporary() As Boolean
            Get
                Return Me.isTemporaryField
            End Get
            Set
                Me.isTemporaryField = Value
            End Set
        End Property

        ''' <summary>
        ''' Guid is kept as a plain string, so the serializer does not check its format.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()>
        Public Property Guid() As String
            Get
                Return Me.guidField
            End Get
            Set
                Me.guidField = Value
            End Set
        End Property

    End Class

End Namespace
