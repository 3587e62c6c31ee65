' Represents a Cartesian point row whose coordinates are held as a list of measure values under
' ATTR.D8_Coordinates.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Public Class IfcCartesianPoint
        Inherits IfcPoint

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables.Item(LANG.ID_TABLE_IFCCARTESIANPOINT)
            SetTable(table, False)
        End Sub

        ''' <summary>
        ''' The list goes straight to and from the base list helpers. This property never checks the
        ''' list's length or contents, so an empty list or a point of any dimension passes through.
        ''' </summary>
        Public Property Coordinates As List(Of Double)
            Get
                Return GetMeasureValueList(ATTR.D8_Coordinates)
            End Get
            Set(value As List(Of Double))
                SetMeasureValueList(ATTR.D8_Coordinates, value)
            End Set
        End Property

    End Class
End Namespace
