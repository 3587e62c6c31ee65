' Represents a building storey row and adds a nullable elevation, read and written as a measure
' value under ATTR.D14_Elevation.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Public Class IfcBuildingStorey
        Inherits IfcSpatialStructureElement

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables.Item(LANG.ID_TABLE_IFCBUILDINGSTOREY)
            SetTable(table, False)
        End Sub

        ''' <summary>
        ''' The property is Double?, so callers must handle Nothing from the getter. A Nothing
        ''' assigned here is handed to SetMeasureValueIfChanged as it is.
        ''' </summary>
        Public Property Elevation As Double?
            Get
                Return GetMeasureValue(ATTR.D14_Elevation)
            End Get
            Set(value As Double?)
                SetMeasureValueIfChanged(ATTR.D14_Elevation, value)
            End Set
        End Property

    End Class
End Namespace
