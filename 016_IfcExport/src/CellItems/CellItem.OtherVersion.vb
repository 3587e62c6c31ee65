' Turns a column-type description back into the ColumnType member whose name it spells, ignoring
' case, and falls back to Basic for any other text.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.Units

' Members of CellItem that nothing calls, built on names defined nowhere: kept out of the build (README).

Namespace CellItems
Friend Class CellItem

    Private Function GetColumnTypeFromDescription(ByVal description As String) As ColumnType
        ' Both sides are upper-cased, so "angle", "Angle" and "ANGLE" all match ColumnType.Angle;
        ' description must not be Nothing, since ToUpper is called on it.
        Select Case description.ToUpper

            Case ColumnType.Angle.ToString.ToUpper
                Return ColumnType.Angle
            Case ColumnType.Space.ToString.ToUpper
                Return ColumnType.Space
            Case ColumnType.Zone.ToString.ToUpper
                Return ColumnType.Zone
            Case ColumnType.Presentation.ToString.ToUpper
                Return ColumnType.Presentation
            Case ColumnType.Material.ToString.ToUpper
                Return ColumnType.Material
            Case ColumnType.Double.ToString.ToUpper
                Return ColumnType.Double
            Case ColumnType.Money.ToString.ToUpper
                Return ColumnType.Money
            Case ColumnType.Metric.ToString.ToUpper
                Return ColumnType.Metric
            Case ColumnType.Classification.ToString.ToUpper
                Return ColumnType.Classification
            Case ColumnType.Basic.ToString.ToUpper
                Return ColumnType.Basic
        End Select
        ' Any text outside the ten names listed above, such as "String" or an empty string, ends
        ' here as Basic, the same result an explicit "basic" gives.
        Return ColumnType.Basic
    End Function

End Class
End Namespace
