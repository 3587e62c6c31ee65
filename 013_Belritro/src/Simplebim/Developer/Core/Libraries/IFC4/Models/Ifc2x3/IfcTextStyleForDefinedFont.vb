' Wraps an "Ifc2x3::IfcTextStyleForDefinedFont" row directly on Ifc2x3Base. It has two untyped row
' references, one for the colour and one for the background colour, both stored under
' Attr-prefixed keys.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcTextStyleForDefinedFont
    Inherits Ifc2x3Base


#Region "Constructors"

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As DataModel.Model)
        ' With no explicit MyBase.New call, VB first runs the base's parameterless constructor,
        ' not the Boolean overload that the other Model constructors pass True to.
        Const NAME As String = "Ifc2x3::IfcTextStyleForDefinedFont"
        Dim tv As DataModel.Table = model.Tables(NAME)
        SetTable(tv, False)
    End Sub

#End Region 'Constructors


#Region "Values"

    ''' <inheritdoc cref="IfcTextStyleForDefinedFont"/>
    Public Property Colour As Ifc2x3Base
        Get
            Return Factory.getWrapper(GetReferencedRow("Attr996772"))
        End Get
        Set
            SetReferencedRow("Attr996772", Value.Row)
        End Set
    End Property

    ''' <inheritdoc cref="IfcTextStyleForDefinedFont"/>
    Public Property BackgroundColour As Ifc2x3Base
        Get
            Return Factory.getWrapper(GetReferencedRow("Attr996856"))
        End Get
        Set
            SetReferencedRow("Attr996856", Value.Row)
        End Set
    End Property

#End Region 'Values

End Class
End Namespace
