' Wraps a representation-map row that pairs a mapping-origin reference with a reference to an
' IfcRepresentation.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public Class IfcRepresentationMap
        Inherits Ifc4Base

#Region "Constructors"

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            ' This constructor has no explicit MyBase call, so Ifc4Base's parameterless
            ' constructor runs implicitly first; SetTable then binds the table.
            Dim t As Table = model.Tables(TABLEID_IfcRepresentationMap)
            SetTable(t, False)
        End Sub


#End Region

#Region "Properties"

        Public Property MappingOrigin As Ifc4Base
            Get
                ' Returned as Ifc4Base with no cast, so the origin may be any wrapper type the
                ' factory produces for the stored row.
                Return Factory.GetWrapper(GetReferencedRow(FIELDID_IfcRepresentationMap_MappingOrigin))
            End Get
            Set
                SetReferencedRow(FIELDID_IfcRepresentationMap_MappingOrigin, Value.Row)
            End Set
        End Property

        Public Property MappedRepresentation As IfcRepresentation
            Get
                ' TryCast accepts any IfcRepresentation subclass, since IfcRepresentation itself
                ' is MustInherit and only subclasses can exist.
                Return TryCast(Factory.GetWrapper(GetReferencedRow(FIELDID_IfcRepresentationMap_MappedRepresentation)), IfcRepresentation)
            End Get
            Set
                SetReferencedRow(FIELDID_IfcRepresentationMap_MappedRepresentation, Value.Row)
            End Set
        End Property

#End Region

    End Class

End Namespace
