' Carries a Double setting through XML serialization as the Value attribute of its element.
Imports Belritro.Simplebim.Developer.Core.Settings.Xml
Imports System.Xml.Serialization

Namespace Settings.Xml
    Public Class DoubleValue : Inherits XmlValueBase

        Friend Sub New()
            MyBase.New()
        End Sub

        <XmlAttribute(AttributeName:="Value")>
        Public Value As Double

    End Class
End Namespace
