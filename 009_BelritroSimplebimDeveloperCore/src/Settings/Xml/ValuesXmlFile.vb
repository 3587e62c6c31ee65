' Defines the XML-serializable forms of setting values. Each class is built from its matching
' settings value by copying the name and value, and XmlSerializer then writes it inside the
' settings file's Values list. The ShouldSerializeValue methods follow the serializer's naming
' pattern so empty values are left out. ImageValue stores its bitmap as Base64 text.
Imports Belritro.Simplebim.Developer.Settings
Imports System.Drawing
Imports System.IO
Imports System.Xml.Serialization

Namespace Settings.Xml

    Partial Public Class GuidValue
        Inherits XmlValueBase

        ''' <summary>
        ''' The stored Value is the text form of the GUID, taken from the untyped ValueAsObject
        ''' through CStr, so the XML holds a plain string.
        ''' </summary>
        Friend Sub New(value As SettingsGuidValue)
            Me.Name = value.Name
            Me.Value = CStr(value.ValueAsObject)
        End Sub

    End Class

    ''' <summary>
    ''' Holds free text as a child Value element. Whitespace-only text is dropped on save, so a
    ''' value of "   " comes back unset after a reload.
    ''' </summary>
    Public Class TextValue
        Inherits XmlValueBase

        <XmlElement(ElementName:="Value")>
        Public Value As String

        Friend Sub New()
        End Sub

        Friend Sub New(value As SettingsTextValue)
            Me.Name = value.Name
            Me.Value = value.Value
        End Sub

        ''' <summary>
        ''' XmlSerializer finds this method by its ShouldSerialize-plus-member-name pattern, and
        ''' returning False leaves the Value element out entirely.
        ''' </summary>
        Public Function ShouldSerializeValue() As Boolean
            Return Not String.IsNullOrWhiteSpace(Me.Value)
        End Function

    End Class

    Partial Public Class BooleanValue
        Inherits XmlValueBase

        Friend Sub New(value As SettingsBooleanValue)
            Me.Name = value.Name
            Me.Value = value.Value
        End Sub

    End Class

    Partial Public Class ArgbValue
        Inherits XmlValueBase

        Friend Sub New(value As SettingsArgbValue)
            Me.Name = value.Name
            ' Without a value the components are not assigned, so an unset colour keeps the
            ' member's default.
            If value.HasValue Then Me.Value = value.GetComponents()
        End Sub

    End Class

    Partial Public Class StringValue
        Inherits XmlValueBase

        Friend Sub New()
        End Sub

    End Class

    Public Class ImageValue
        Inherits XmlValueBase

        ''' <summary>
        ''' An Image cannot be serialized directly, so it is hidden here and carried by ImageBase64,
        ''' which is written under the element name Value.
        ''' </summary>
        <XmlIgnore()>
        Public Property Value As Image

        <XmlElement(ElementName:="Value")>
        Public Property ImageBase64 As String
            Get
                If Me.Value IsNot Nothing Then
                    ' The Bitmap type converter turns the image into a byte array, which is then
                    ' encoded as Base64 text.
                    Return System.Convert.ToBase64String(CType(System.ComponentModel.TypeDescriptor.GetConverter(GetType(Bitmap)).ConvertTo(Value, GetType(Byte())), Byte()))
                Else
                    Return String.Empty
                End If
            End Get
            Set(value As String)
                Dim bytes As Byte() = Nothing
                Dim memoryStream As MemoryStream

                ' Null or empty text means there is no image, so Value is cleared and decoding is
                ' skipped. Invalid Base64 makes FromBase64String throw.
                If String.IsNullOrEmpty(value) = False Then
                    bytes = System.Convert.FromBase64String(value)
                Else
                    Me.Value = Nothing
                    Return
                End If

                ' The stream is not disposed because a GDI+ Bitmap built from a stream needs that
                ' stream to stay open for the bitmap's lifetime.
                memoryStream = New MemoryStream(bytes)

                Me.Value = New Bitmap(memoryStream)
            End Set
        End Property

        Public Function ShouldSerializeValue() As Boolean
            Return (Me.Value IsNot Nothing)
        End Function

        Friend Sub New()
        End Sub

        Friend Sub New(value As SettingsImageValue)
            Me.Name = value.Name
            Me.Value = value.Value
        End Sub
    End Class

    Public Class UriValue
        Inherits XmlValueBase

        ''' <summary>
        ''' Unlike TextValue, the URI text is written as an attribute named Value rather than as a
        ''' child element.
        ''' </summary>
        <XmlAttribute(AttributeName:="Value")>
        Public Value As String

        Friend Sub New()
        End Sub

        Friend Sub New(value As SettingsUriValue)
            Me.Name = value.Name
            Me.Value = CStr(value.ValueAsObject)
        End Sub

        Public Function ShouldSerializeValue() As Boolean
            Return Not String.IsNullOrWhiteSpace(Me.Value)
        End Function

    End Class

    Partial Public Class IntegerValue
        Inherits XmlValueBase

        Friend Sub New(value As SettingsIntegerValue)
            Me.Name = value.Name
            Me.Value = value.Value
        End Sub


    End Class

    Public Class StringListValue
        Inherits XmlValueBase

        ''' <summary>
        ''' The list is written as an Items element with one Item child per string.
        ''' </summary>
        <XmlArray("Items")>
        <XmlArrayItem(GetType(String), ElementName:="Item")>
        Public Value As List(Of String)

        Friend Sub New()
        End Sub

        Friend Sub New(value As SettingsStringListValue)
            Me.Name = value.Name
            Me.Value = value.Value
        End Sub

        Public Function ShouldSerializeValue() As Boolean
            Return (Me.Value IsNot Nothing) AndAlso (Me.Value.Count > 0)
        End Function

    End Class

    Public Class IntegerListValue
        Inherits XmlValueBase

        <XmlArray("Items")>
        <XmlArrayItem(GetType(Integer), ElementName:="Item")>
        Public Value As List(Of Integer)

        Friend Sub New()
        End Sub

        Friend Sub New(value As SettingsIntegerListValue)
            Me.Name = value.Name
            Me.Value = value.Value
        End Sub

        ''' <summary>
        ''' Returns False both for Nothing and for a list with zero items, so an unset list and an
        ''' empty list produce the same XML.
        ''' </summary>
        Public Function ShouldSerializeValue() As Boolean
            Return (Me.Value IsNot Nothing) AndAlso (Me.Value.Count > 0)
        End Function

    End Class

    Partial Public Class DoubleValue
        Inherits XmlValueBase

        Friend Sub New(value As SettingsDoubleValue)
            Me.Name = value.Name
            Me.Value = value.Value
        End Sub

    End Class

End Namespace
