' Abstract base for tessellated face sets that adds a coordinates reference, a normals list and a
' closed flag on top of IfcTessellatedItem. It has no Model constructor, so a concrete subclass
' supplies the table, and both protected constructors only forward to the base.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Public MustInherit Class IfcTessellatedFaceSet
        Inherits IfcTessellatedItem
        Protected Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub


        Protected Sub New(ByVal dummy As Boolean)
            MyBase.New(dummy)
        End Sub

        Public Property [Coordinates] As IfcCartesianPointList3D
        Get
            ' TryCast yields Nothing when the referenced row's wrapper is not an
            ' IfcCartesianPointList3D, so a mismatched reference reads back as Nothing rather than
            ' raising an exception.
            Return TryCast(Factory.GetWrapper(GetReferencedRow(IfcTableD.TESSELLATEDFACESET_COORDINATES)), IfcCartesianPointList3D)
        End Get
        Set(value As IfcCartesianPointList3D)
            SetReferencedRow(IfcTableD.TESSELLATEDFACESET_COORDINATES, value.Row)
        End Set
        End Property
        Public Property [Normals] As List(Of Double)
        Get
            Return GetDoubleValueList(IfcTableD.TESSELLATEDFACESET_NORMALS)
        End Get
        Set(value As List(Of Double))
            SetDoubleValueList(IfcTableD.TESSELLATEDFACESET_NORMALS, value)
        End Set
        End Property
        Public Property [Closed] As Boolean?
        Get
            Return GetBooleanValue(IfcTableD.TESSELLATEDFACESET_CLOSED)
        End Get
        Set(value As Boolean?)
            SetBooleanValueIfChanged(IfcTableD.TESSELLATEDFACESET_CLOSED, value)
        End Set
        End Property
    End Class
End Namespace
