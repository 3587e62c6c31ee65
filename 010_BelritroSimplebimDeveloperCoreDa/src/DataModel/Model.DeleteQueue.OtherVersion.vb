' Carries out pending row deletions and checks references held in cell values. ProcessDeleteQueue
' first decides, table by table, whether to clear all rows or remove only the marked ones. It then
' performs the removals after the scan, so no Rows collection changes while it is being
' enumerated. The reference checks report failures through onInvalidDataException, which throws or
' writes to Trace depending on TrowInvalidRowReferenceExceptions.
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Units
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns

Namespace DataModel

    Partial Public NotInheritable Class Model
        Implements IDisposable
        Implements IWithAppearance3D
        Implements IWithAppearance2D
        Implements IComparable(Of Model)

        Public Sub ProcessDeleteQueue()

            Dim rowTablesToClear As New List(Of Table)
            Dim rowsToRemove As New List(Of Row)

            For Each modelTable As Table In Me.Tables
                ' A table that needs no row scan has all its rows cleared. Any other table gives
                ' up only the rows marked for delete.
                If modelTable.IsRowScanRequired = False Then
                    rowTablesToClear.Add(modelTable)
                Else
                    For Each queuedRow As Row In modelTable.Rows
                        If queuedRow.IsMarkedForDelete Then
                            rowsToRemove.Add(queuedRow)
                        End If
                    Next
                End If
            Next

            For Each modelTable As Table In rowTablesToClear
                modelTable.Rows.Clear()
            Next

            For Each queuedRow As Row In rowsToRemove
                Row.PhysicallyRemoveRow(queuedRow)
            Next

        End Sub

        Private Sub onInvalidDataException(ByVal message As String)
            ' Throws ArgumentException when the flag is set, so the trace line is written only
            ' when the flag is clear.
            If TrowInvalidRowReferenceExceptions Then
                Throw New ArgumentException(message)
            End If
            Trace.WriteLine(message)
        End Sub

        Private Function TestForInvalidTableReference(ByVal refValue As ReferenceValue, ByVal columnName As String, ByVal tableName As String) As Boolean
            ' Looks the table up by the reference's table ID and lets TestForInvalidKey judge the
            ' row ID.
            Dim tbl As Table = CType(Me.Tables.GetTable(refValue.TableId), Table)
            Return TestForInvalidKey(tbl, refValue.RowId, columnName, tableName)
        End Function

        ''' <summary>
        ''' Returns True when the reference is usable and False at the first failed check. The
        ''' checks run in order: table exists, table not deleted, column exists, column not deleted,
        ''' row exists, row not deleted. With the throwing flag set, a failure raises an exception
        ''' instead of returning. For example, an existing table whose referenced column is deleted
        ''' passes the first three checks and stops at the fourth, reporting the table's name.
        ''' </summary>
        Private Function TestForInvalidCellReference(ByVal reference As CellReference, ByVal sourceTable As Table, ByVal sourceRow As Row) As Boolean
            Dim location As String
            Dim referencedTable As Table = Nothing
            Dim referencedColumn As ColumnBase = Nothing
            Dim referencedRow As Row = Nothing

            If Me.Tables.TryGetTable(reference.TableId, referencedTable) = False Then
                location = String.Format("Value in table '{0}'", sourceTable.Name)
                onInvalidDataException(String.Format("{0} refers to a table, but the reference is not valid. Missing table e.g.", location))
                Return False
            End If

            If referencedTable.IsDeleted Then
                location = String.Format("Value in table '{0}'", sourceTable.Name)
                onInvalidDataException(String.Format("{0} refers to a deleted table.", location))
                Return False
            End If

            If referencedTable.Columns.TryGetColumn(reference.ColumnId, referencedColumn) = False Then
                location = String.Format("Value in table '{0}'", sourceTable.Name)
                onInvalidDataException(String.Format("{0} refers to a column in table '{1}', but the reference is not valid. Missing column in table e.g.", location, referencedTable.Name))
                Return False
            End If

            If referencedColumn.IsDeleted Then
                location = String.Format("Value in table '{0}'", sourceTable.Name)
                onInvalidDataException(String.Format("{0} refers to a deleted column in table '{1}'.", location, referencedTable.Name))
                Return False
            End If

            ' From here on, the messages also name the column: placeholder {1} is the referenced
            ' table and {2} is the column.
            If referencedTable.TryGetRow(reference.RowId, referencedRow) = False Then
                location = String.Format("Value in table '{0}'", sourceTable.Name)
                onInvalidDataException(String.Format("{0} refers to column '{2}' in table '{1}', but the row reference is not valid. Missing row e.g.", location, referencedTable.Name, referencedColumn.Name))
                Return False
            End If

            If referencedRow.IsDeleted Then
                location = String.Format("Value in table '{0}'", sourceTable.Name)
                onInvalidDataException(String.Format("{0} refers to column '{2}' in table '{1}', but the row is deleted.", location, referencedTable.Name, referencedColumn.Name))
                Return False
            End If

            Return True
        End Function

End Class

End Namespace
