Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.Units
Imports RowModel

' Members of IfcDecubificationContext that nothing calls, built on names defined nowhere: kept out of the build (README).

Namespace Rows
Friend Class RowCollection2

        ''' <summary>
        ''' Upper-cases col and compares it with each ColumnType member name, also upper-cased, so
        ''' the match ignores case: "double" becomes "DOUBLE", which equals
        ''' ColumnType.Double.ToString.ToUpper, and the function returns ColumnType.Double. A col of
        ''' Nothing throws NullReferenceException at ToUpper, before any case is tried.
        ''' </summary>
        Private Function GetValueType(col As String) As ColumnType

            Select Case col.ToUpper

                Case ColumnType.Boolean.ToString.ToUpper

                    Return ColumnType.Boolean

                Case ColumnType.Integer.ToString.ToUpper

                    Return ColumnType.Integer

                Case ColumnType.Double.ToString.ToUpper

                    Return ColumnType.Double

                Case ColumnType.Price.ToString.ToUpper

                    Return ColumnType.Price

                Case ColumnType.MeasureValue.ToString.ToUpper

                    Return ColumnType.MeasureValue

                ' The name "Unknown" returns ColumnType.Unknown, while any name that matches no
                ' case returns ColumnType.String, so Unknown is chosen only by its own name.
                Case ColumnType.Unknown.ToString.ToUpper

                    Return ColumnType.Unknown

                Case ColumnType.String.ToString.ToUpper

                    Return ColumnType.String

                Case ColumnType.Reference.ToString.ToUpper

                    Return ColumnType.Reference

                Case ColumnType.List.ToString.ToUpper

                    Return ColumnType.List

                Case ColumnType.String.ToString.ToUpper

                    Return ColumnType.String

                ' Any unrecognised column type name falls back to Text.
                Case Else

                    Return ColumnType.String

            End Select

        End Function

End Class
End Namespace
