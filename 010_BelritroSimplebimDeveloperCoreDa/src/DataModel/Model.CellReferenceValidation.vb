' Checks that reference cell values point at valid rows. Each invalid one either throws or is
' logged, depending on TrowInvalidRowReferenceExceptions. ValidateAllRowReferences walks every row
' of every table and feeds each available reference value and each classification item value
' through ValidateRowReference, setting the flag only for that walk.
Option Compare Text

Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace DataModel

  Partial Public NotInheritable Class Model
    Implements IDisposable
    Implements IWithAppearance3D
    Implements IComparable(Of Model)

    Private Sub OnInvalidRowReference(ByVal message As String)

      ' Throws ArgumentException when the flag is set, so the message is logged only when the flag
      ' is clear.
      If TrowInvalidRowReferenceExceptions Then
        Throw New ArgumentException(message)
      End If

      Log(message)

    End Sub

    Private Sub ValidateRowReference(cellValue As ReferenceValue, sourceTableName As String, sourceColumnName As String)

      ' Resolves the referenced table by name, then passes it on with the value's row index and
      ' the source names to the four-argument overload.
      Dim itemTable As Table = Tables.ItemByName(cellValue.TableName)

      ValidateRowReference(itemTable,
                           cellValue.RowIndex,
                           sourceTableName,
                           sourceColumnName)

    End Sub

    Public Sub ValidateAllRowReferences(throwExceptions As Boolean)

      Dim save As Boolean

      Me.ThrowIfDisposed()

      ' The previous flag value is saved here and put back after the walk, so the throwExceptions
      ' argument governs only this call's checks.
      save = TrowInvalidRowReferenceExceptions

      TrowInvalidRowReferenceExceptions = throwExceptions

      TraceOut(String.Format("'{0}': Validating rowkeys.", Name))

      For Each table As Table In Tables

        For Each row As Row In table.Rows

          For Each column As ColumnBase In table.Columns

            If column.ColumnType = ColumnType.Reference Then

              Dim cell As Cell = row.Cells.ItemFromColumnId(column.Id)

              ' Cells without an available value are skipped. Single-aggregation columns hold one
              ' ReferenceValue, and the others hold a ReferenceValueList whose items are checked
              ' one by one.
              If cell.Status = CellStatus.Available Then

                If column.AggregationType = AggregationType.Single Then

                  Dim refValue As ReferenceValue = DirectCast(cell.Value, ReferenceValue)
                  ValidateRowReference(refValue, table.Name, column.Name)

                Else

                  For Each itemValue As ReferenceValue In DirectCast(cell.Value, ReferenceValueList)

                    ValidateRowReference(itemValue, table.Name, column.Name)

                  Next

                End If

              End If

            End If

          Next

          ' Classification item values are checked with no source column name.
          If table.HasClassificationColumn Then

            For Each itemValue As ReferenceValue In DirectCast(row.ClassificationItemValue, ReferenceValueList)

              ValidateRowReference(itemValue, table.Name, vbNullString)

            Next

          End If

        Next

      Next

      TraceOut(String.Format("'{0}': Rowkeys validated.", Name))

      TrowInvalidRowReferenceExceptions = save

    End Sub

End Class

End Namespace
