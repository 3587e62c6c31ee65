' Carries a Boolean setting through XML serialization as the Value attribute of its element.
Imports Belritro.Simplebim.Developer.Core.Settings.Xml
Imports System.Xml.Serialization

Namespace Settings.Xml
    Public Class BooleanValue : Inherits XmlValueBase

        Friend Sub New()
            MyBase.New()
        End Sub

        <XmlAttribute(AttributeName:="Value")>
        Public Value As Boolean

    End Class
End Namespace
