' Represents an edge whose start and end vertices are references to other rows. Getters resolve
' the referenced row through Factory.GetWrapper and TryCast it to IfcVertex, and setters store the
' vertex's Row.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcEdge
    Inherits IfcTopologicalRepresentationItem

#Region "CONSTRUCTORS"
    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub
    ''' <summary>
    ''' Protected so that subclasses, such as IfcEdgeCurve, can call MyBase.New(True) and then set
    ''' their own table.
    ''' </summary>
    Protected Sub New(ByVal dummy As Boolean)
        MyBase.New(dummy)
    End Sub
    Public Sub New(ByVal model As Model)
        MyBase.New(True)
        Dim t = model.Tables(TABLE_IFCEDGE)
        SetTable(t, False)
    End Sub
#End Region

#Region "PROPERTIES"
    Public Property EdgeStart As IfcVertex
        Get
            ' TryCast yields Nothing whenever the wrapper is not an IfcVertex.
            Return TryCast(Factory.GetWrapper(GetReferencedRow(COL_IFCEDGE_EDGESTART)), IfcVertex)
        End Get
        Set(ByVal value As IfcVertex)
            ' value.Row is read directly, so assigning Nothing throws NullReferenceException.
            SetReferencedRow(COL_IFCEDGE_EDGESTART, value.Row)
        End Set
    End Property

    Public Property EdgeEnd As IfcVertex
        Get
            Return TryCast(Factory.GetWrapper(GetReferencedRow(COL_IFCEDGE_EDGEEND)), IfcVertex)
        End Get
        Set(ByVal value As IfcVertex)
            SetReferencedRow(COL_IFCEDGE_EDGEEND, value.Row)
        End Set
    End Property
#End Region
End Class
End Namespace
