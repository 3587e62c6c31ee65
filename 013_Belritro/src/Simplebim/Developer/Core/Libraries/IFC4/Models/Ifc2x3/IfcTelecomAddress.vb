' Exposes the two telecom attributes of an "Ifc2x3::IfcTelecomAddress" row on top of IfcAddress. A
' wrapper either takes an existing Row or binds to the named table of a given model, and both
' properties read and write strings on that row through the base helpers.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcTelecomAddress
    Inherits IfcAddress


#Region "Constructors"

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As DataModel.Model)
        MyBase.New(True)
        Const NAME As String = "Ifc2x3::IfcTelecomAddress"
        Dim tv As DataModel.Table = model.Tables(NAME)
        SetTable(tv, False)
    End Sub

#End Region 'Constructors


#Region "Values"

    ''' <inheritdoc cref="IfcTelecomAddress"/>
    Public Property PagerNumber As String
        Get
            ' PagerNumber is stored under the key "Attr994626" rather than under its own name.
            Return GetStringValue("Attr994626")
        End Get
        Set
            SetStringValueIfChanged("Attr994626", Value)
        End Set
    End Property

    ''' <inheritdoc cref="IfcTelecomAddress"/>
    Public Property WWWHomePageURL As String
        Get
            Return GetStringValue("WWWHomePageURL")
        End Get
        Set
            SetStringValueIfChanged("WWWHomePageURL", Value)
        End Set
    End Property

#End Region 'Values

End Class
End Namespace
