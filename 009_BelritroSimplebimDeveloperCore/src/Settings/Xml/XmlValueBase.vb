Namespace Settings.Xml

    ''' <summary>
    ''' Known element inside XmlNode; holds all eventual settings 
    ''' values for each XmlNode instance
    ''' </summary>
    ''' <remarks></remarks>
    Public MustInherit Class XmlValueBase

#Region "PROPERTIES"

        <System.Xml.Serialization.XmlAttribute(AttributeName:="Name")>
        Public Name As String

#End Region

#Region "CONSTRUCTOR"

        ''' <summary>
        ''' Constructor.
        ''' </summary>
        Protected Sub New()
        End Sub

#End Region

    End Class

End Namespace
