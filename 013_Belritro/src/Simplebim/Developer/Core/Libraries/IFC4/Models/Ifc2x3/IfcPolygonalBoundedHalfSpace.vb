' Wraps a row as a half space bounded by a polygon, adding a Position placement and a
' PolygonalBoundary curve to its half-space base. Each reference resolves through
' Factory.GetWrapper and is filtered to its declared type. Each setter writes the row of the given
' wrapper.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Models.Ifc2x3

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    Partial Public Class IfcPolygonalBoundedHalfSpace
        Inherits IfcHalfSpaceSolid

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        '''  <summary> Create a new empty instance of a IfcPolygonalBoundedHalfSpace </summary>
        Public Sub New(ByVal model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables(IfcPolygonalBoundedHalfSpace.DefaultTableName)
            SetTable(table, False)
        End Sub

        Public Property Position As IfcAxis2Placement3D
            Get
                ' A missing reference and a wrapper that is not an IfcAxis2Placement3D both give
                ' Nothing.
                Dim w = Factory.GetWrapper(GetReferencedRow(IfcPolygonalBoundedHalfSpace.PropDefPosition))
                If w IsNot Nothing AndAlso TypeOf w Is IfcAxis2Placement3D Then Return CType(w, IfcAxis2Placement3D)
                Return Nothing
            End Get
            Set(value As IfcAxis2Placement3D)
                ' The value must not be Nothing, because its Row is read directly.
                SetReferencedRow(IfcPolygonalBoundedHalfSpace.PropDefPosition, value.Row)
            End Set
        End Property

        Public Property PolygonalBoundary As IfcBoundedCurve
            Get
                ' Only IfcBoundedCurve wrappers, including subclasses such as IfcPolyline, pass
                ' this check. Anything else, or a missing reference, gives Nothing.
                Dim w = Factory.GetWrapper(GetReferencedRow(IfcPolygonalBoundedHalfSpace.PropDefPolygonalBoundary))
                If w IsNot Nothing AndAlso TypeOf w Is IfcBoundedCurve Then Return CType(w, IfcBoundedCurve)
                Return Nothing
            End Get
            Set(value As IfcBoundedCurve)
                ' The value must not be Nothing, because its Row is read directly.
                SetReferencedRow(IfcPolygonalBoundedHalfSpace.PropDefPolygonalBoundary, value.Row)
            End Set
        End Property

    End Class
End Namespace
