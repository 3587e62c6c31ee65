' Defines plain data classes that XmlSerializer maps to and from XML query conditions, one for
' each value kind: date-time, date, double, integer and logical. Each query item holds an Operator
' attribute and, except the logical one, a child element that wraps a list of values, giving the
' shape <XValueQueryItem Operator="..."><XValues><Val/>...</XValues></XValueQueryItem>. Optional
' attributes use either a paired Specified flag or a default value, so absent attributes
' round-trip without being written. The classes hold no logic and do no validation, so whatever
' consumes them must interpret the operators and values.
Imports System.Xml
Imports System.Xml.Serialization
Imports Belritro.JalroNia.Core.DataCube

Namespace Xml
 ''' <summary>
 ''' Each class here is marked as an XML root with an empty namespace, so it can be serialized on
 ''' its own as a document element named after the class. IsNullable False keeps xsi:nil off that
 ''' element.
 ''' </summary>
 <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.7.3081.0")>  _
 <System.SerializableAttribute()>  _
 <System.Diagnostics.DebuggerStepThroughAttribute()>  _
 <System.ComponentModel.DesignerCategoryAttribute("code")>  _
 <System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)>  _
Public Class DateTimeValueQueryItem
    
    ''' <summary>
    ''' Wraps the list of date-time values. If it is left as Nothing, the DateTimeValues child
    ''' element is omitted on write.
    ''' </summary>
    Private itemField As DateTimeValues
    
    Private operatorField As DateTimeOperator
    
    ''' <summary>
    ''' Stored as the ValueNow attribute. Because its default is False, the serializer writes the
    ''' attribute only when it is True, and a missing attribute reads back as False.
    ''' </summary>
    Private valueNowField As Boolean
    
    Private valueNowDayOffsetField As Integer
    
    ''' <summary>
    ''' Each offset field has a Specified partner. XmlSerializer writes the matching attribute only
    ''' when the partner is True, and sets the partner to True when it reads the attribute, so
    ''' consumers can tell an absent offset from an explicit zero.
    ''' </summary>
    Private valueNowDayOffsetSpecifiedField As Boolean
    
    Private valueNowHourOffsetField As Integer
    
    Private valueNowHourOffsetSpecifiedField As Boolean
    
    Private valueNowMinuteOffsetField As Integer
    
    Private valueNowMinuteOffsetSpecifiedField As Boolean
    
    ''' <summary>
    ''' The second offset is a Double, unlike the three Integer offsets, so it can carry fractions
    ''' such as 1.5. Its attribute text follows XML number formatting, not the current culture.
    ''' </summary>
    Private valueNowSecondOffsetField As Double
    
    Private valueNowSecondOffsetSpecifiedField As Boolean
    
    ''' <summary>
    ''' The child element name is fixed to DateTimeValues, which matches the wrapper class's own
    ''' root name, so the same XML shape reads whether the list is nested here or parsed alone.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("DateTimeValues")>  _
    Public Property Item() As DateTimeValues
        Get
            Return Me.itemField
        End Get
        Set
            Me.itemField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Operator has no default value and no Specified flag, so it is always written. An XML item
    ''' without it leaves the field at its zero value.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property [Operator]() As DateTimeOperator
        Get
            Return Me.operatorField
        End Get
        Set
            Me.operatorField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute(),  _
     System.ComponentModel.DefaultValueAttribute(false)>  _
    Public Property ValueNow() As Boolean
        Get
            Return Me.valueNowField
        End Get
        Set
            Me.valueNowField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Example: setting ValueNowDayOffset to -1 without setting ValueNowDayOffsetSpecified to True
    ''' writes no attribute at all, so the item reads back with offset 0 and the flag False.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property ValueNowDayOffset() As Integer
        Get
            Return Me.valueNowDayOffsetField
        End Get
        Set
            Me.valueNowDayOffsetField = value
        End Set
    End Property
    
    ''' <summary>
    ''' XmlIgnore keeps this flag out of the XML itself. XmlSerializer finds it by the name
    ''' ValueNowDayOffsetSpecified, so renaming either property silently breaks the pairing.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property ValueNowDayOffsetSpecified() As Boolean
        Get
            Return Me.valueNowDayOffsetSpecifiedField
        End Get
        Set
            Me.valueNowDayOffsetSpecifiedField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property ValueNowHourOffset() As Integer
        Get
            Return Me.valueNowHourOffsetField
        End Get
        Set
            Me.valueNowHourOffsetField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property ValueNowHourOffsetSpecified() As Boolean
        Get
            Return Me.valueNowHourOffsetSpecifiedField
        End Get
        Set
            Me.valueNowHourOffsetSpecifiedField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property ValueNowMinuteOffset() As Integer
        Get
            Return Me.valueNowMinuteOffsetField
        End Get
        Set
            Me.valueNowMinuteOffsetField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property ValueNowMinuteOffsetSpecified() As Boolean
        Get
            Return Me.valueNowMinuteOffsetSpecifiedField
        End Get
        Set
            Me.valueNowMinuteOffsetSpecifiedField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property ValueNowSecondOffset() As Double
        Get
            Return Me.valueNowSecondOffsetField
        End Get
        Set
            Me.valueNowSecondOffsetField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Follows the same pairing rule as the other offset flags: it must be True for
    ''' ValueNowSecondOffset to be emitted.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property ValueNowSecondOffsetSpecified() As Boolean
        Get
            Return Me.valueNowSecondOffsetSpecifiedField
        End Get
        Set
            Me.valueNowSecondOffsetSpecifiedField = value
        End Set
    End Property
End Class

'''<summary>
'''List of DateTime values
'''</summary>
 <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.7.3081.0")>  _
 <System.SerializableAttribute()>  _
 <System.Diagnostics.DebuggerStepThroughAttribute()>  _
 <System.ComponentModel.DesignerCategoryAttribute("code")>  _
 <System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)>  _
Public Class DateTimeValues
    
    ''' <summary>
    ''' Items are written as repeated DTVal elements directly inside DateTimeValues, in array order,
    ''' with no extra wrapper element. A Nothing array writes no DTVal elements.
    ''' </summary>
    Private itemsField() As Date
    
    ''' <summary>
    ''' DTVal uses the default xs:dateTime form, so the text keeps the time of day and, depending on
    ''' the Kind of each Date, a time-zone marker.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("DTVal")>  _
    Public Property Items() As Date()
        Get
            Return Me.itemsField
        End Get
        Set
            Me.itemsField = value
        End Set
    End Property
End Class

 ''' <summary>
 ''' The date counterpart of DateTimeValueQueryItem. It has a single ValueToday flag and one
 ''' whole-day offset that has no Specified partner.
 ''' </summary>
 <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.7.3081.0")>  _
 <System.SerializableAttribute()>  _
 <System.Diagnostics.DebuggerStepThroughAttribute()>  _
 <System.ComponentModel.DesignerCategoryAttribute("code")>  _
 <System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)>  _
Public Class DateValueQueryItem
    
    Private itemField As DateValues
    
    Private operatorField As DateOperator
    
    Private valueTodayField As Boolean
    
    ''' <summary>
    ''' This day offset has no Specified flag. Instead, the DefaultValue of 0 on its property makes
    ''' zero the absent case.
    ''' </summary>
    Private valueTodayOffsetField As Integer
    
    <System.Xml.Serialization.XmlElementAttribute("DateValues")>  _
    Public Property Item() As DateValues
        Get
            Return Me.itemField
        End Get
        Set
            Me.itemField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property [Operator]() As DateOperator
        Get
            Return Me.operatorField
        End Get
        Set
            Me.operatorField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute(),  _
     System.ComponentModel.DefaultValueAttribute(false)>  _
    Public Property ValueToday() As Boolean
        Get
            Return Me.valueTodayField
        End Get
        Set
            Me.valueTodayField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Example: a ValueTodayOffset of 0 writes no attribute and reads back as 0, while 3 writes
    ''' ValueTodayOffset="3". An explicit zero and a missing attribute are therefore
    ''' indistinguishable.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute(),  _
     System.ComponentModel.DefaultValueAttribute(0)>  _
    Public Property ValueTodayOffset() As Integer
        Get
            Return Me.valueTodayOffsetField
        End Get
        Set
            Me.valueTodayOffsetField = value
        End Set
    End Property
End Class

'''<summary>
'''List of Date values
'''</summary>
 <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.7.3081.0")>  _
 <System.SerializableAttribute()>  _
 <System.Diagnostics.DebuggerStepThroughAttribute()>  _
 <System.ComponentModel.DesignerCategoryAttribute("code")>  _
 <System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)>  _
Public Class DateValues
    
    Private itemsField() As Date
    
    ''' <summary>
    ''' DataType date makes each DVal carry only the calendar date in yyyy-MM-dd form. Any time part
    ''' of the Date is dropped on write and reads back as midnight.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("DVal", DataType:="date")>  _
    Public Property Items() As Date()
        Get
            Return Me.itemsField
        End Get
        Set
            Me.itemsField = value
        End Set
    End Property
End Class

 ''' <summary>
 ''' A numeric query item for Double values. It adds two optional attributes, Decimals and
 ''' Tolerance, and each one is gated by its own Specified flag.
 ''' </summary>
 <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.7.3081.0")>  _
 <System.SerializableAttribute()>  _
 <System.Diagnostics.DebuggerStepThroughAttribute()>  _
 <System.ComponentModel.DesignerCategoryAttribute("code")>  _
 <System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)>  _
Public Class DoubleValueQueryItem
    
    Private itemField As DoubleValues
    
    Private operatorField As NumericOperator
    
    Private decimalsField As Integer
    
    ''' <summary>
    ''' This backing field is named differently from the others, but XmlSerializer pairs by the
    ''' public property DecimalsSpecified, so the pairing still holds.
    ''' </summary>
    Private decimalsFieldSpecified As Boolean
    
    Private toleranceField As Double
    
    Private toleranceFieldSpecified As Boolean
    
    <System.Xml.Serialization.XmlElementAttribute("DoubleValues")>  _
    Public Property Item() As DoubleValues
        Get
            Return Me.itemField
        End Get
        Set
            Me.itemField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property [Operator]() As NumericOperator
        Get
            Return Me.operatorField
        End Get
        Set
            Me.operatorField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Written only while DecimalsSpecified is True. For example, Decimals 2 with the flag False is
    ''' lost on a round trip and reads back as 0.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property Decimals() As Integer
        Get
            Return Me.decimalsField
        End Get
        Set
            Me.decimalsField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property DecimalsSpecified() As Boolean
        Get
            Return Me.decimalsFieldSpecified
        End Get
        Set
            Me.decimalsFieldSpecified = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property Tolerance() As Double
        Get
            Return Me.toleranceField
        End Get
        Set
            Me.toleranceField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Must be True for Tolerance to appear in the XML. After reading, False means no Tolerance
    ''' attribute was present, not that the tolerance is zero.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property ToleranceSpecified() As Boolean
        Get
            Return Me.toleranceFieldSpecified
        End Get
        Set
            Me.toleranceFieldSpecified = value
        End Set
    End Property
End Class

'''<summary>
'''List of double values
'''</summary>
 <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.7.3081.0")>  _
 <System.SerializableAttribute()>  _
 <System.Diagnostics.DebuggerStepThroughAttribute()>  _
 <System.ComponentModel.DesignerCategoryAttribute("code")>  _
 <System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)>  _
Public Class DoubleValues
    
    Private itemsField() As Double
    
    ''' <summary>
    ''' Each Double becomes a repeated DblVal element in array order, formatted with invariant XML
    ''' number rules.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("DblVal")>  _
    Public Property Items() As Double()
        Get
            Return Me.itemsField
        End Get
        Set
            Me.itemsField = value
        End Set
    End Property
End Class

 ''' <summary>
 ''' The integer counterpart of DoubleValueQueryItem. It shares the NumericOperator type but has no
 ''' Decimals or Tolerance attributes.
 ''' </summary>
 <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.7.3081.0")>  _
 <System.SerializableAttribute()>  _
 <System.Diagnostics.DebuggerStepThroughAttribute()>  _
 <System.ComponentModel.DesignerCategoryAttribute("code")>  _
 <System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)>  _
Public Class IntegerValueQueryItem
    
    Private itemField As IntegerValues
    
    Private operatorField As NumericOperator
    
    <System.Xml.Serialization.XmlElementAttribute("IntegerValues")>  _
    Public Property Item() As IntegerValues
        Get
            Return Me.itemField
        End Get
        Set
            Me.itemField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property [Operator]() As NumericOperator
        Get
            Return Me.operatorField
        End Get
        Set
            Me.operatorField = value
        End Set
    End Property
End Class

'''<summary>
'''List of integer values
'''</summary>
 <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.7.3081.0")>  _
 <System.SerializableAttribute()>  _
 <System.Diagnostics.DebuggerStepThroughAttribute()>  _
 <System.ComponentModel.DesignerCategoryAttribute("code")>  _
 <System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)>  _
Public Class IntegerValues
    
    Private itemsField() As Integer
    
    ''' <summary>
    ''' Each Integer becomes a repeated IntVal element directly under IntegerValues. A value outside
    ''' the Int32 range in the XML makes deserialization fail.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("IntVal")>  _
    Public Property Items() As Integer()
        Get
            Return Me.itemsField
        End Get
        Set
            Me.itemsField = value
        End Set
    End Property
End Class

 ''' <summary>
 ''' Unlike the other query items, this one has no child element: both its operator and its single
 ''' value are XML attributes.
 ''' </summary>
 <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.7.3081.0")>  _
 <System.SerializableAttribute()>  _
 <System.Diagnostics.DebuggerStepThroughAttribute()>  _
 <System.ComponentModel.DesignerCategoryAttribute("code")>  _
 <System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=false)>  _
Public Class LogicalValueQueryItem
    
    Private operatorField As LogicalOperator
    
    Private valueField As LogicalType
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property [Operator]() As LogicalOperator
        Get
            Return Me.operatorField
        End Get
        Set
            Me.operatorField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Value has no default and no Specified flag, so it is always written. When the attribute is
    ''' missing, the field stays at its zero value.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property Value() As LogicalType
        Get
            Return Me.valueField
        End Get
        Set
            Me.valueField = value
        End Set
    End Property
End Class

End Namespace
