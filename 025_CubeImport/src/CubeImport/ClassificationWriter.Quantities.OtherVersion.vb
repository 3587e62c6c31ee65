' Writes one read value into a data cube row: the cell's column is looked up by the spec's
' identity key and added to the row's table when absent. The value is then stored under the
' column's type, unless the user has already edited that cell. String values go through a string
' index kept on the spec, so the same text can be reused across rows.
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

    Private Shared Sub WriteCellValue(ByVal row As Row, ByVal spec As CellSpec)

        Dim edcolumn As ColumnBase = Nothing
        Dim editVal As Object = Nothing
        Dim edcoltype As ColumnType = Nothing
        Dim dcmeasure As MeasureValue = Nothing

        ' A spec with no value writes nothing and adds no column.
        If spec.Value Is Nothing Then Exit Sub

        edcolumn = row.Table.Columns.Item(spec.Identity.Key)

        editVal = spec.Value
        edcoltype = spec.ColumnType

        ' A missing column is created from the spec, and both kinds are read-aggregated: measure
        ' columns take the spec's unit, all others only its column type.
        If edcolumn Is Nothing Then

            If edcoltype = ColumnType.MeasureValue Then
                edcolumn = row.Table.Columns.Add(spec.Identity, spec.Unit, AggregationType.Read)
            Else
                edcolumn = row.Table.Columns.Add(spec.Identity, edcoltype, AggregationType.Read)
            End If

        End If

        ' Cells the user has edited keep their value; only cells in any other status are written.
        If Not row.Cells.Item(edcolumn.Key).Status = CellStatus.Edited Then

            ' The existing column's type decides first: when the table already has a measure
            ' column, Double and Integer values alike are wrapped as MeasureValue, whatever type
            ' the spec names.
            If edcolumn.ColumnType = ColumnType.MeasureValue Then

                If edcoltype = ColumnType.MeasureValue Then
                    dcmeasure = New MeasureValue(DirectCast(editVal, Double))
                ElseIf edcoltype = ColumnType.Double Then
                    dcmeasure = New MeasureValue(DirectCast(editVal, Double))
                ElseIf edcoltype = ColumnType.Integer Then
                    dcmeasure = New MeasureValue(CInt(editVal))
                End If

                row.Cells.Add(edcolumn.Key, dcmeasure)

            ElseIf edcoltype = ColumnType.String Then

                ' Empty text adds no cell. Otherwise the spec's cached StringIndex is tried first.
                If Not String.IsNullOrEmpty(DirectCast(editVal, String)) Then
                    'Get or create reference value
                    If row.Cells.AddStringCellWithIndex(edcolumn.Key, spec.StringIndex) Is Nothing AndAlso Not String.IsNullOrEmpty(DirectCast(editVal, String)) Then
                        Dim dcvalue As Cell = row.Cells.Add(edcolumn.Key, DirectCast(editVal, String))
                        ' Only when no cell came back from the index is the text added, and its
                        ' new index is stored on the spec so later rows written with this spec
                        ' reuse it.
                        spec.StringIndex = CType(dcvalue.Value, StringValue).Index
                    End If
                End If

            ElseIf edcoltype = ColumnType.Double Then
                ' A Double column still receives a MeasureValue, not a plain Double.
                row.Cells.Add(edcolumn.Key, New MeasureValue(DirectCast(editVal, Double)))

            ElseIf edcoltype = ColumnType.Integer Then
                row.Cells.Add(edcolumn.Key, CInt(editVal))

            ElseIf edcoltype = ColumnType.Boolean Then
                row.Cells.Add(edcolumn.Key, DirectCast(editVal, Boolean))

            ElseIf edcoltype = ColumnType.Logical Then
                row.Cells.Add(edcolumn.Key, DirectCast(editVal, LogicalType))

            End If
        End If

    End Sub


End Class
End Namespace
