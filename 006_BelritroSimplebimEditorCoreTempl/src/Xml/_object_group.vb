' Defines the XML form of a group filter: a GroupQueryItem element holds any number of
' GroupIdentity children, each naming a group through its Name and CategoryKeyOrName attributes.
' XmlSerializer fills and writes these objects, and the classes store the values without checking
' them.
Namespace Xml

    <System.SerializableAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.7.3081.0"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute([AnonymousType]:=True), _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)> _
    Public Class GroupQueryItem

        Private itemsField() As GroupIdentity

        ''' <summary>
        ''' Each array entry becomes its own &lt;GroupIdentity&gt; child, in array order, with no
        ''' wrapping element; a Nothing array writes no children.
        ''' </summary>
        <Global.System.Xml.Serialization.XmlElementAttribute("GroupIdentity")> _
        Public Property Items() As GroupIdentity()
            Get
                Return Me.itemsField
            End Get
            Set(ByVal value() As GroupIdentity)
                Me.itemsField = value
            End Set
        End Property
    End Class

    <System.SerializableAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.7.3081.0"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute([AnonymousType]:=True), _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)> _
    Public Class GroupIdentity

        Private nameField As String

        Private categoryKeyOrNameField As String

        ''' <summary>
        ''' Both properties map to attributes of the &lt;GroupIdentity&gt; element, and a property
        ''' left as Nothing is left out of the output rather than written empty.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set(ByVal value As String)
                Me.nameField = value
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
