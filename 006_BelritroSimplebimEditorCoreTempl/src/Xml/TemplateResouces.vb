' Defines the object model that XmlSerializer maps to and from template resource XML, plus small
' element types for metadata, enrichment columns and times of day. Data nests from
' TemplateResources through its UniqueIdBuckets groups down to UniqueIdBucket entries, each
' holding a list of UID strings. Every class carries XmlRoot with an empty namespace, so each one
' can also be read or written as a document's root element. Properties marked XmlAttribute map to
' attributes on the class's own element. Array properties marked XmlElement map to repeated child
' elements with no wrapping element. The classes hold no logic, so all parsing rules come from the
' serializer attributes.
Option Explicit On
Option Strict On

Imports System.Xml.Serialization

Namespace Xml
    ''' <summary>
    ''' Top-level holder, where each UniqueIdBuckets child element in the XML becomes one array
    ''' entry, kept in document order.
    ''' </summary>
    <Serializable(), _
     XmlType(AnonymousType:=True), _
     Global.System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.7.3081.0"), _
     Global.System.Diagnostics.DebuggerStepThroughAttribute(), _
     Global.System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class TemplateResources
        ''' <summary>
        ''' When no UniqueIdBuckets elements are present, the array can stay Nothing after
        ''' deserializing, so code that walks it should check for Nothing first.
        ''' </summary>
        <XmlElement("UniqueIdBuckets")> _
        Public Property UniqueIdBuckets() As UniqueIdBuckets()
    End Class

    <Serializable(), _
     XmlType(AnonymousType:=True), _
     Global.System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.7.3081.0"), _
     Global.System.Diagnostics.DebuggerStepThroughAttribute(), _
     Global.System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class UniqueIdBuckets

        ''' <summary>
        ''' These backing fields hold the serialized state, and the properties below read and write
        ''' them without any checks.
        ''' </summary>
        Private _uniqueIdBucketField() As UniqueIdBucket

        Private _idField As String

        Private _bucketTypeField As UniqueIdBucketsBucketType

        <XmlElement("UniqueIdBucket")> _
        Public Property UniqueIdBucket() As UniqueIdBucket()
            Get
                Return _uniqueIdBucketField
            End Get
            Set(value As UniqueIdBucket())
                _uniqueIdBucketField = value
            End Set
        End Property

        ''' <summary>
        ''' ID and BucketType become attributes of the UniqueIdBuckets element, and a Nothing ID is
        ''' left out when writing.
        ''' </summary>
        <XmlAttribute()> _
        Public Property ID() As String
            Get
                Return _idField
            End Get
            Set(value As String)
                _idField = value
            End Set
        End Property

        ''' <summary>
        ''' BucketType is a value type with no DefaultValue, so the serializer writes it on every
        ''' output, and when it is absent on input it keeps the enum's zero value.
        ''' </summary>
        <XmlAttribute()> _
        Public Property BucketType() As UniqueIdBucketsBucketType
            Get
                Return _bucketTypeField
            End Get
            Set(value As UniqueIdBucketsBucketType)
                _bucketTypeField = value
            End Set
        End Property
    End Class

    <Serializable(), _
     XmlType(AnonymousType:=True), _
     Global.System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.7.3081.0"), _
     Global.System.Diagnostics.DebuggerStepThroughAttribute(), _
     Global.System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class UniqueIdBucket

        Private _uIDField() As String

        Private _idField As String

        ''' <summary>
        ''' Each UID child element adds one string, so two UID elements holding a and b give a
        ''' two-item array in that order.
        ''' </summary>
        <XmlElement("UID")> _
        Public Property UID() As String()
            Get
                Return _uIDField
            End Get
            Set(value As String())
                _uIDField = value
            End Set
        End Property

        <XmlAttribute()> _
        Public Property ID() As String
            Get
                Return _idField
            End Get
            Set(value As String)
                _idField = value
            End Set
        End Property
    End Class

    <Serializable(), _
     XmlType(AnonymousType:=True), _
     Global.System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.7.3081.0"), _
     Global.System.Diagnostics.DebuggerStepThroughAttribute(), _
     Global.System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class Metadata

        Private _itemsField() As MetadataItem

        ''' <summary>
        ''' Items maps to repeated MetadataItem child elements, not to an element named Items.
        ''' </summary>
        <XmlElement("MetadataItem")> _
        Public Property Items() As MetadataItem()
            Get
                Return _itemsField
            End Get
            Set(value As MetadataItem())
                _itemsField = value
            End Set
        End Property
    End Class

    <Serializable(), _
     XmlType(AnonymousType:=True), _
     Global.System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.7.3081.0"), _
     Global.System.Diagnostics.DebuggerStepThroughAttribute(), _
     Global.System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class EnrichmentValueColumns

        Private _itemsField() As EnrichmentValueColumn

        ''' <summary>
        ''' Items maps to repeated EnrichmentValueColumn child elements, and it stays Nothing if
        ''' none appear.
        ''' </summary>
        <XmlElement("EnrichmentValueColumn")> _
        Public Property Items() As EnrichmentValueColumn()
            Get
                Return _itemsField
            End Get
            Set(value As EnrichmentValueColumn())
                _itemsField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Stores a time as three separate integer attributes with no range check, so values such as
    ''' Hours=25 or Minutes=-1 pass through unchanged.
    ''' </summary>
    <Serializable(), _
     XmlType(AnonymousType:=True), _
     Global.System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.7.3081.0"), _
     Global.System.Diagnostics.DebuggerStepThroughAttribute(), _
     Global.System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class TimeOfDay

        Private _hoursField As Integer

        Private _minutesField As Integer

        Private _secondsField As Integer

        ''' <summary>
        ''' Hours has no DefaultValue, so it is always written, even when it is 0.
        ''' </summary>
        <XmlAttribute()> _
        Public Property Hours() As Integer
            Get
                Return _hoursField
            End Get
            Set(value As Integer)
                _hoursField = value
            End Set
        End Property

        ''' <summary>
        ''' DefaultValue(0) makes the serializer omit Minutes when it is 0, and a missing attribute
        ''' reads back as 0, so an element with only Hours=7 round-trips as 7:00:00.
        ''' </summary>
        <XmlAttribute(), _
         Global.System.ComponentModel.DefaultValueAttribute(0)> _
        Public Property Minutes() As Integer
            Get
                Return _minutesField
            End Get
            Set(value As Integer)
                _minutesField = value
            End Set
        End Property

        ''' <summary>
        ''' Seconds follows the same rule as Minutes, being left out when it is 0 and read as 0 when
        ''' absent.
        ''' </summary>
        <XmlAttribute(), _
         Global.System.ComponentModel.DefaultValueAttribute(0)> _
        Public Property Seconds() As Integer
            Get
                Return _secondsField
            End Get
            Set(value As Integer)
                _secondsField = value
            End Set
        End Property
    End Class
End Namespace
