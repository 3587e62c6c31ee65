' Represents a 3D point list row. It mirrors the 2D class but reads and writes
' ATTR.D8_CoordList3D.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Public Class IfcCartesianPointList3D
        Inherits IfcCartesianPointList

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables.Item(LANG.ID_TABLE_IFCCARTESIANPOINTLIST3D)
            SetTable(table, False)
        End Sub

        ''' <summary>
        ''' Has the same name and flat List(Of Double) shape as the 2D property. Code that handles
        ''' both must use the runtime type, not this property, to tell the dimension.
        ''' </summary>
        Public Property CoordList As List(Of Double)
            Get
                Return GetMeasureValueList(ATTR.D8_CoordList3D)
            End Get
            Set(value As List(Of Double))
                SetMeasureValueList(ATTR.D8_CoordList3D, value)
            End Set
        End Property

    End Class
End Namespace
