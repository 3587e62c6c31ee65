' Resolves a table from cached indexes and pushes the given column, value and item indexes down to
' the table or to a referenced row. Both methods take a table ByRef from the caller. They reuse it
' while it is still usable, otherwise look the table up again, and hand the result back so the
' next call can reuse it. Option Compare Text makes the table-name match in
' GetValueReferenceByCache case-insensitive.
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

    Friend Sub GetTableByCache(tableManagedIndex As Int32,
                               rowManagedIndex As Int32,
                               columnIndex As Int32,
                               valueIndex As Int32,
                               itemIndex As Int32,
                               ByRef ioTable As Table)

      Dim table As Table

      ' The caller's table is reused only when it is set, is not deleted and has the requested
      ' managed index. In every other case the table is looked up again by managed index.
      If ioTable Is Nothing Then
        table = Tables.ItemByManagedIndex(tableManagedIndex)
      ElseIf ioTable.IsDeleted Then
        table = Tables.ItemByManagedIndex(tableManagedIndex)
      ElseIf ioTable.ManagedIndex <> tableManagedIndex Then
        table = Tables.ItemByManagedIndex(tableManagedIndex)
      Else
        table = ioTable
      End If

      ' Row validation runs only while unsafe row references are disabled.
      If Not EnableUnsafeRowReferences Then
        ValidateRowReference(table, rowManagedIndex, vbNullString, vbNullString)
      End If

      If table IsNot Nothing AndAlso Not table.IsDeleted Then

        ' With a classification column, the row index goes down along with the other indexes.
        ' Without one, only the column and value indexes are set on the table.
        If table.HasClassificationColumn Then
          table.ClassificationColumn.SetCachedIndexes(rowManagedIndex, columnIndex, valueIndex, itemIndex)
        Else
          table.SetCachedIndexes(columnIndex, valueIndex)
        End If

      End If

      ioTable = table

    End Sub

    Friend Sub GetValueReferenceByCache(value As ReferenceValue,
                                        columnIndex As Int32,
                                        valueIndex As Int32,
                                        itemIndex As Int32,
                                        ByRef validatedOrMappedTable As Table)

      Dim table As Table

      If validatedOrMappedTable Is Nothing Then

        table = Tables.ItemByName(value.TableName)

      ElseIf validatedOrMappedTable.IsDeleted Then

        table = Tables.ItemByName(value.TableName)

      Else

        ' Names compare case-insensitively here, so a cached table named "Walls" still matches a
        ' reference to "walls".
        If validatedOrMappedTable.Name = value.TableName Then
          table = validatedOrMappedTable
        Else
          table = Tables.ItemByName(value.TableName)
        End If

      End If

      If table IsNot Nothing AndAlso Not table.IsDeleted Then

        ' Only tables with a classification column get their row's cached indexes set. A row that
        ' is missing or carries a delete mark is skipped.
        If table.HasClassificationColumn Then

          Dim row As Row = table.Rows.ItemById(value.RowId)

          If row IsNot Nothing AndAlso Not row.HasDeleteMark Then
            row.SetCachedIndexes(columnIndex, valueIndex, itemIndex)
          End If

        End If

      End If

      ' The lookup result is handed back even when it is Nothing or deleted, so the caller's next
      ' call looks the table up again.
      validatedOrMappedTable = table

    End Sub

End Class

End Namespace
