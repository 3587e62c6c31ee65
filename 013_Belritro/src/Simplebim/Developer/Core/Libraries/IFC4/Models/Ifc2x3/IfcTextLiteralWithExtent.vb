' Extends IfcTextLiteral with an extent reference and a box alignment string, for rows of the
' "Ifc2x3::IfcTextLiteralWithExtent" table. Literal, Placement and Path are inherited from the
' base wrapper.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcTextLiteralWithExtent
    Inherits IfcTextLiteral


#Region "Constructors"

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As DataModel.Model)
        ' True selects IfcTextLiteral's protected Boolean constructor, the only base overload that
        ' takes a Boolean. SetTable then binds to this type's own table name, not the base one.
        MyBase.New(True)
        Const NAME As String = "Ifc2x3::IfcTextLiteralWithExtent"
        Dim tv As DataModel.Table = model.Tables(NAME)
        SetTable(tv, False)
    End Sub

#End Region 'Constructors


#Region "Values"

    ''' <inheritdoc cref="IfcTextLiteralWithExtent"/>
    Public Property Extent As IfcPlanarExtent
        Get
            Return TryCast(Factory.getWrapper(GetReferencedRow("Attr995800")), IfcPlanarExtent)
        End Get
        Set
            SetReferencedRow("Attr995800", Value.Row)
        End Set
    End Property

    ''' <inheritdoc cref="IfcTextLiteralWithExtent"/>
    Public Property BoxAlignment As String
        Get
            Return GetStringValue("BoxAlignment")
        End Get
        Set
            SetStringValueIfChanged("BoxAlignment", Value)
        End Set
    End Property

#End Region 'Values

End Class
End Namespace
