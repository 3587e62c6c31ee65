Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace DataModel
    Partial Friend Class CellValueStorage

#Region "Null storage"

        ''' <summary>
        ''' Constant "Null" storage
        ''' Necessary for units and empty tables without row/columns
        ''' </summary>
        Private Class CellVs_BNull
            Inherits CellVs_Base

            ''' <summary>
            ''' The row count is only passed to the base. This storage holds no references
            ''' whatever the table size.
            ''' </summary>
            Friend Sub New(ByVal rowCount As Int32)

                MyBase.New(rowCount)

            End Sub

            ''' <summary>
            ''' Returns always 0
            ''' </summary>
            Friend Overrides ReadOnly Property Count As Integer
                Get
                    Return 0
                End Get
            End Property

            ''' <summary>
            ''' Returns always false()
            ''' </summary>
            Friend Overrides Function Contains(row As Integer, referencedByRow As Integer,
                                               referencedByColumn As Integer) As Boolean

                ' No reference is ever stored, so any query reports absence.
                Return False

            End Function

            ''' <summary>
            ''' There is nothing to release, so calling Close more than once is harmless.
            ''' </summary>
            Friend Overrides Sub Close()

                'Do nothing.

            End Sub

            ''' <summary>
            ''' There is no list to compact.
            ''' </summary>
            Friend Overrides Sub Deflate()

                'Do nothing.

            End Sub

            ''' <summary>
            ''' Returns cells referencing. Always empty list.
            ''' </summary>
            ''' <returns>Always empty list.</returns>
            ''' <remarks>Always empty ReferenceValueList.</remarks>
            Friend Overrides ReadOnly Property ReferencedByRows As ReferenceValueList
                Get
                    ' A new instance on each call, so no list object is shared between
                    ' callers.
                    Return New ReferenceValueList
                End Get
            End Property

            ''' <summary>
            ''' Returns cells referencing cell at <paramref name="row" />.
            ''' </summary>
            ''' <param name="row">Row index of value to be returned.</param>
            ''' <returns>Enumerable list of integers.</returns>
            ''' <remarks>Always empty ReferenceValueList.</remarks>
            Friend Overrides ReadOnly Property ReferencedByRows(ByVal row As Int32) As ReferenceValueList
                Get
                    Return New ReferenceValueList
                End Get
            End Property

            ''' <summary>
            ''' Returns cells referencing cell at <paramref name="row" /> and
            ''' <paramref name="column" />.
            ''' </summary>
            ''' <param name="row">Row index of value to be returned.</param>
            ''' <param name="column">Column index of value to be returned.</param>
            ''' <returns>Enumerable list of integers.</returns>
            ''' <remarks>Always empty ReferenceValueList.</remarks>
            Friend Overrides ReadOnly Property ReferencedByRows(ByVal row As Int32, ByVal column As Int32) _
                As Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues.ReferenceValueList
                Get
                    Return New ReferenceValueList
                End Get
            End Property


            ''' <summary>
            ''' Returns cells referencing cell at row of 
            ''' <paramref name="classification">classification</paramref>,
            ''' item <paramref name="identity">identity</paramref> in
            ''' <paramref name="columns">model</paramref>.
            ''' </summary>
            ''' <param name="classification">Row classification of value to be returned.</param>
            ''' <param name="identity">Row identity of value to be returned.</param>
            ''' <param name="columns">Model of value to be returned.</param>
            ''' <returns>Enumerable list of integers.</returns>
            ''' <remarks>Always empty ReferenceValueList.</remarks>
            Friend Overloads Overrides ReadOnly Property ReferencedByRows _
                (ByVal classification As ClassificationBase, _
                 ByVal identity As IdentityBase,
                 ByVal columns As Model) As ReferenceValueList
                Get

                    Return New ReferenceValueList()

                End Get
            End Property

            ''' <summary>
            ''' Returns all cells referencing the cell.
            ''' </summary>
            ''' <returns>List of cell referencing <paramref name="model" />.Helper.Values[row, column].
            '''          Always empty list.</returns>
            Friend Overrides ReadOnly Property ReferencedByCells _
                (ByVal model As Model) As List(Of Cell)
                Get

                    ' A new empty list on each call; no model lookup is made.
                    Dim result As New List(Of Cell)()

                    Return result

                End Get
            End Property

        End Class

#End Region

#Region "Binary list storage"

        ''' <summary>
        ''' Storage of rows of one table column referencing the cell.
        ''' The list grows from a single value to a small list and then to a large list.
        ''' </summary>
        Partial Private Class CellVs_BList
            Inherits CellVs_Base

            ''' <summary>
            ''' Holds a BinaryListSingle, BinaryListSmall or BinaryListLarge, and becomes
            ''' Nothing after Close or after the only entry of a single list is removed. Count
            ''' is the only member here that checks for Nothing; every other member reads
            ''' _values directly, so it must be set before they are used.
            ''' </summary>
            Private _values As BinaryListBase

            ''' <summary>
            ''' Key value of the referencing table.
            ''' </summary>
            Friend ReadOnly Property TableKeyValue As Int32
                Get
                    Return _values.TableKeyValue
                End Get
            End Property

            ''' <summary>
            ''' Key value of the referencing column.
            ''' </summary>
            Friend ReadOnly Property ColumnKeyValue As Int32
                Get
                    Return _values.ColumnKeyValue
                End Get
            End Property

            ''' <summary>
            ''' Adds a referencing row. Grows the underlying list when necessary.
            ''' </summary>
            ''' <param name="row">Referencing row.</param>
            Friend Sub Add(ByVal row As Int32)

                ' The first extra row turns the single entry into a small list built from it,
                ' and the new list then replaces the field. No branch matches when _values is
                ' Nothing, so nothing is added in that case.
                If TypeOf _values Is BinaryListSingle Then

                    Dim singleList As BinaryListSingle = DirectCast(_values, BinaryListSingle)
                    Dim smallList As New BinaryListSmall(singleList)
                    smallList.Add(row)
                    _values = smallList

                ElseIf TypeOf _values Is BinaryListSmall Then

                    ' Ten entries is the limit for the small list. The eleventh row creates a
                    ' large list from the full small list and is then added to that large
                    ' list. Up to ten, the row goes into the small list itself.
                    If _values.Count = 10 Then
                        Dim smallList As BinaryListSmall = DirectCast(_values, BinaryListSmall)
                        Dim largeList As New BinaryListLarge(smallList)
                        largeList.Add(row)
                        _values = largeList
                    Else
                        _values.Add(row)
                    End If

                ElseIf TypeOf _values Is BinaryListLarge Then

                    ' The large list is the last stage and takes every further row.
                    _values.Add(row)

                End If

            End Sub

            ''' <summary>
            ''' Underlying list of referencing rows.
            ''' </summary>
            Friend ReadOnly Property Values As BinaryListBase
                Get
                    Return _values
                End Get
            End Property

            ''' <summary>
            ''' Number of referencing rows.
            ''' </summary>
            Friend Overrides ReadOnly Property Count As Integer
                Get
                    ' Reached after Close, or after the single entry has been removed.
                    If _values Is Nothing Then
                        Return 0
                    End If
                    Return _values.Count
                End Get
            End Property

            Friend Overrides Function Contains(row As Integer, referencedByRow As Integer,
                                               referencedByColumn As Integer) As Boolean

                If Me.ColumnKeyValue <> referencedByColumn Then
                    Return False
                End If

                Return _values.Contains(referencedByRow, referencedByColumn)

            End Function

            ''' <summary>
            ''' Removes a reference.
            ''' </summary>
            ''' <returns>True if the reference was removed.</returns>
            Friend Function Remove(ByVal row As Int32, ByVal column As Int32) As Boolean

                If TypeOf _values Is BinaryListSingle Then

                    Dim singleList As BinaryListSingle = DirectCast(_values, BinaryListSingle)

                    If singleList.Contains(row, column) Then
                        ' A single list is not emptied in place. The field is cleared instead,
                        ' which is why Count returns 0 for Nothing.
                        _values = Nothing
                        Return True
                    End If

                    Return False

                End If

                ' Small and large lists remove in place. This method never turns them back
                ' into a smaller list type.
                Return _values.Remove(row, column)

            End Function

            Friend Overrides Sub Close()

                _values.Close()
                ' Clearing the field makes Count return 0 afterwards. Members that read
                ' _values must not be used after this.
                _values = Nothing

            End Sub

            Friend Overrides Sub Deflate()

                _values.Deflate()

            End Sub

            ''' <summary>
            ''' Returns all rows referencing the cell.
            ''' </summary>
            Friend Overrides ReadOnly Property ReferencedByRows As ReferenceValueList
                Get
                    ' Everything in the list comes from one table column, so no filtering is
                    ' needed for this overload.
                    Dim result As New ReferenceValueList(True)
                    _values.AppendToRowReferenceList(result)
                    Return result
                End Get
            End Property

            ''' <summary>
            ''' Returns rows of table <paramref name="tableKey" /> referencing the cell.
            ''' </summary>
            Friend Overrides ReadOnly Property ReferencedByRows(ByVal tableKey As Int32) As ReferenceValueList
                Get
                    Dim result As New ReferenceValueList(True)

                    ' All stored rows come from one table, so either the whole list is
                    ' appended or none of it.
                    If _values.TableKeyValue = tableKey Then
                        _values.AppendToRowReferenceList(result)
                    End If

                    Return result
                End Get
            End Property

            ''' <summary>
            ''' Returns rows referencing the cell from column <paramref name="columnKey" />.
            ''' </summary>
            Friend Overrides ReadOnly Property ReferencedByRows(ByVal tableKey As Int32, ByVal columnKey As Int32) _
                As Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues.ReferenceValueList
                Get
                    Dim result As New ReferenceValueList(True)

                    ' Only the column key is compared here. The tableKey argument does not
                    ' affect the result.
                    If _values.ColumnKeyValue = columnKey Then
                        _values.AppendToRowReferenceList(result)
                    End If

                    Return result
                End Get
            End Property

            ''' <summary>
            ''' Returns rows referencing the cell when the referencing table has
            ''' <paramref name="classification" /> and the referencing column has
            ''' <paramref name="identity" />.
            ''' </summary>
            Friend Overloads Overrides ReadOnly Property ReferencedByRows _
                (ByVal classification As ClassificationBase, _
                 ByVal identity As IdentityBase,
                 ByVal model As Model) As ReferenceValueList
                Get

                    Dim column As ColumnBase = Nothing
                    Dim result As ReferenceValueList
                    Dim table As Table

                    result = New ReferenceValueList(True)

                    ' The classification is checked on the table first. The column is looked
                    ' up only when the table has that classification.
                    table = model.Tables.ItemByKeyValue(_values.TableKeyValue)

                    If table.Classifications.Contains(classification.Key) Then

                        column = table.Columns.ItemByKeyValue(_values.ColumnKeyValue)

                        ' Rows are added only when both the table classification and the
                        ' column identity match. Otherwise the list is returned empty.
                        If column.Identities.Contains(identity) Then
                            _values.AppendToRowReferenceList(result)
                        End If

                    End If

                    Return result

                End Get
            End Property

            ''' <summary>
            ''' Returns all available cells referencing the cell.
            ''' </summary>
            Friend Overrides ReadOnly Property ReferencedByCells _
                (ByVal model As Model) As List(Of Cell)
                Get

                    Dim cell As Cell
                    Dim row As Row
                    Dim table As Table = Nothing
                    row = Nothing
                    Dim result As New List(Of Cell)()

                    ' If the table cannot be found, the result is empty rather than an error.
                    If model.Helper.TryGetTable(Me.TableKeyValue, table) Then
                        ' Every stored row is visited, in the order the list enumerates them.
                        For Each rowIndex As Int32 In _values
                            ' Rows that no longer exist in the table are skipped without
                            ' error.
                            If table.TryGetRow(rowIndex, row) Then
                                cell = row.Cells(Me.ColumnKeyValue)
                                ' Only cells with status Available are returned. Cells in any
                                ' other status are left out, so the result can be shorter than
                                ' Count.
                                If cell.Status = CellStatus.Available Then
                                    result.Add(cell)
                                End If
                            End If
                        Next
                    End If

                    Return result

                End Get
            End Property

        End Class

#End Region

    End Class
End Namespace
