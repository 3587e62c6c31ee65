Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.Units
Imports Belritro.simplebim.Developer.Core.Libraries.IFC2x3
Imports Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex

' Members of ClassificationWriter.Quantities that nothing calls, built on names defined nowhere: kept out of the build (README).

Namespace CubeImport
Partial Friend Class ClassificationWriter

    Private Shared Sub WriteCellValue(ByVal o As Row, ByVal x As CellSpec)

        Dim edcolumn As ColumnBase = Nothing
        Dim editVal As Object = Nothing
        Dim edcoltype As ColumnType = Nothing
        Dim dcmeasure As MeasureValue = Nothing

        ' A spec without a value writes nothing and creates no column.
        If x.Value Is Nothing Then Exit Sub

        edcolumn = o.Table.Columns.Item(x.Identity.Key)

        editVal = x.Value
        edcoltype = x.ColumnType

        If edcolumn Is Nothing Then

            ' Measure columns are created with the spec's unit instead of a column type.
            If edcoltype = ColumnType.MeasureValue Then
                edcolumn = o.Table.Columns.Add(x.Identity, x.Unit, AggregationType.Read)
            Else
                edcolumn = o.Table.Columns.Add(x.Identity, edcoltype, AggregationType.Read)
            End If

        End If

        ' A cell already marked Edited keeps its value, so an import never replaces it.
        If Not o.Cells.Item(edcolumn.Key).Status = CellStatus.Edited Then

            ' The existing column's type decides the cell kind. A Measure column takes Measure,
            ' Double or Integer spec values, each wrapped as a MeasureValue.
            If edcolumn.ColumnType = ColumnType.MeasureValue Then

                If edcoltype = ColumnType.MeasureValue Then
                    dcmeasure = New MeasureValue(DirectCast(editVal, Double))
                ElseIf edcoltype = ColumnType.Double Then
                    dcmeasure = New MeasureValue(DirectCast(editVal, Double))
                ElseIf edcoltype = ColumnType.Integer Then
                    dcmeasure = New MeasureValue(CInt(editVal))
                End If

                o.Cells.Add(edcolumn.Key, dcmeasure)

            ElseIf edcoltype = ColumnType.String Then

                If Not String.IsNullOrEmpty(DirectCast(editVal, String)) Then
                    'Get or create reference value
                    If o.Cells.AddStringCellWithIndex(edcolumn.Key, x.StringIndex) Is Nothing AndAlso Not String.IsNullOrEmpty(DirectCast(editVal, String)) Then
                        Dim dcvalue As Cell = o.Cells.Add(edcolumn.Key, DirectCast(editVal, String))
                        ' When no cell came back for the cached index, the string is added and its
                        ' logical ID is kept on the spec for the next call with the same spec.
                        x.StringIndex = CType(dcvalue.Value, StringValue).Index
                    End If
                End If

            ElseIf edcoltype = ColumnType.Double Then
                o.Cells.Add(edcolumn.Key, New MeasureValue(DirectCast(editVal, Double)))

            ElseIf edcoltype = ColumnType.Integer Then
                o.Cells.Add(edcolumn.Key, CInt(editVal))

            ElseIf edcoltype = ColumnType.Boolean Then
                o.Cells.Add(edcolumn.Key, DirectCast(editVal, Boolean))

            ElseIf edcoltype = ColumnType.Logical Then
                o.Cells.Add(edcolumn.Key, DirectCast(editVal, LogicalType))

            End If
        End If

    End Sub


End Class
End Namespace
