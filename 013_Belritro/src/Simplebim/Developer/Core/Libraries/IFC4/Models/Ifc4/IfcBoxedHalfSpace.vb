' Wraps a model row as a half-space solid that also references an enclosing bounding box, resolved
' through Factory when read and stored as a row reference when written.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcBoxedHalfSpace
    Inherits IfcHalfSpaceSolid


#Region " Constructors "
    Public Sub New(ByVal row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    Public Sub New(ByVal model As DataCube.DataModel.Model)
        MyBase.New(True)
        Dim table = model.Tables(ENTITIES.IFCBOXEDHALFSPACE)
        Me.SetTable(table, False)
    End Sub
#End Region

#Region " Attributes "
    Public Property Enclosure As IfcBoundingBox
        Get
            Return TryCast(Factory.GetWrapper(Me.GetReferencedRow(ATTRIBUTES.ENCLOSURE)), IfcBoundingBox)
        End Get
        Set(value As IfcBoundingBox)
            ' Requires a box that is not Nothing, since its Row is read and stored.
            Me.SetReferencedRow(ATTRIBUTES.ENCLOSURE, value.Row)
        End Set
    End Property
#End Region

End Class
End Namespace
