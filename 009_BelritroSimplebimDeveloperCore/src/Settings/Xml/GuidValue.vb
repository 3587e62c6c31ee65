' Carries a GUID setting through XML as text in the Value attribute; the text is parsed into a
' Guid only when settings are read back.
Imports Belritro.Simplebim.Developer.Core.Settings.Xml
Imports System
Imports System.Xml.Serialization

Namespace Settings.Xml
    Public Class GuidValue : Inherits XmlValueBase

        Friend Sub New()
            MyBase.New()
        End Sub

        <XmlAttribute(AttributeName:="Value")>
        Public Value As String
        ''' <summary>
        ''' Blank or whitespace text omits the attribute.
        ''' </summary>
        Public Function ShouldSerializeValue() As Boolean
            Return Not String.IsNullOrWhiteSpace(Value)
        End Function

    End Class
End Namespace
