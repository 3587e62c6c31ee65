' Abstract base for indexed texture maps, linking a tessellated face set to its texture vertex
' list through two referenced rows. Only subclasses construct it, either around an existing row or
' through the Boolean constructor, after which the subclass binds its own table.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public MustInherit Class IfcIndexedTextureMap
    Inherits IfcTextureCoordinate

    Protected Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    Protected Sub New(ByVal dummy As Boolean)
        MyBase.New(dummy)
    End Sub

    Public Property MappedTo() As IfcTessellatedFaceSet
        Get
            Return TryCast(Factory.GetWrapper(Me.GetReferencedRow("IfcMappedTo_IndexedTextureMap_Value")), IfcTessellatedFaceSet)
        End Get
        Set(ByVal Value As IfcTessellatedFaceSet)

            ' Value must not be Nothing, since its Row is read before the reference is stored.
            Me.SetReferencedRow("IfcMappedTo_IndexedTextureMap_Value", Value.Row)
        End Set
    End Property

    Public Property TexCoords() As IfcTextureVertexList
        Get
            Return TryCast(Factory.GetWrapper(Me.GetReferencedRow("IfcTexCoords_IndexedTextureMap_Values")), IfcTextureVertexList)
        End Get
        Set(ByVal Value As IfcTextureVertexList)

            Me.SetReferencedRow("IfcTexCoords_IndexedTextureMap_Values", Value.Row)
        End Set
    End Property


End Class
End Namespace
