Namespace Settings.Xml

    ''' <summary>
    ''' Specialized XmlValueBase wrapping an Integer
    ''' </summary>
    ''' <remarks></remarks>
    Public Class IntegerValue
        Inherits XmlValueBase

#Region "PROPERTIES"

        <System.Xml.Serialization.XmlAttribute(AttributeName:="Value")>
        Public Value As Integer

#End Region

#Region "CONSTRUCTOR"

        ''' <summary>
        ''' Constructor.
        ''' </summary>
        Friend Sub New()
        End Sub

#End Region

    End Class

End Namespace
