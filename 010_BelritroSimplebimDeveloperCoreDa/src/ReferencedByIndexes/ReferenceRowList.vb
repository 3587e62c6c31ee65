Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.Identification


Namespace Global.ReferencedByIndexes

    '****************************************
    'row reference list
    '****************************************
    Friend Class ReferenceRowList
        Inherits Global.ReferencedByIndexes.ReferencedByIndexBase

        'reference ranges, one per column
        Private MyRanges As New List(Of ReferencedBy.ReferencedByRowsContainerBase)


#Region "constructors"

        ''' <summary>
        ''' constructor
        ''' </summary>
        Friend Sub New(ByVal referenceType As Integer)

            MyBase.New(referenceType)

        End Sub

        ''' <summary>
        ''' The list a single reference grows into (FragmentDictionary.InsertRange), starting with it.
        ''' </summary>
        Friend Sub New(ByVal singleReference As Global.ReferencedByIndexes.SingleValueReferenceList)
            MyBase.New(singleReference.Index)
            Me.Add(singleReference.ReferencingTableKey, singleReference.ColumnValue, singleReference.RowValue)
        End Sub

        ''' <summary>
        ''' The list a block grows into when a row of another column references the row.
        ''' </summary>
        Friend Sub New(ByVal block As Global.ReferencedByIndexes.ColumnBlockReferenceList)
            MyBase.New(block.Index)
            For Each row As Integer In block.Rows
                Me.Add(block.TableKeyValue, block.GetColumnKeyValue(), row)
            Next
        End Sub

#End Region

#Region "properties"

        ''' <summary>
        ''' number of row references
        ''' </summary>
        Friend Overrides ReadOnly Property Count As Integer
            Get

                'init
                Dim total As Integer

                'sum up references of all ranges
                For Each range As ReferencedBy.ReferencedByRowsContainerBase In MyRanges
                    ' Sums over all ranges; an empty list gives 0. For example, ranges holding 1,
                    ' 4 and 7 references give 12.
                    total += range.Count
                Next

                'return
                Return total

            End Get
        End Property

        ''' <summary>
        ''' all referencing rows
        ''' </summary>
        Friend Overrides ReadOnly Property AllReferencedByRows As ReferenceValueList
            Get

                'init
                Dim rows As New ReferenceValueList(True)

                'collect rows of all ranges
                For Each range As ReferencedBy.ReferencedByRowsContainerBase In MyRanges
                    ' Rows of all ranges go into one list in the order of MyRanges.
                    range.AppendToRowReferenceList(rows)
                Next

                'return
                Return rows

            End Get
        End Property

        ''' <summary>
        ''' referencing rows of a table
        ''' </summary>
        ''' <param name="table">table</param>
        Default Friend Overrides ReadOnly Property ReferencedByRows(ByVal table As Integer) As ReferenceValueList
            Get

                'init
                Dim rows As New ReferenceValueList(True)

                'collect rows of ranges in this table
                For Each range As ReferencedBy.ReferencedByRowsContainerBase In MyRanges
                    If range.ParentColumnIndex = table Then
                        range.AppendToRowReferenceList(rows)
                    End If
                Next

                'return
                Return rows

            End Get
        End Property

        ''' <summary>
        ''' referencing rows of a column
        ''' </summary>
        ''' <param name="table">table</param>
        ''' <param name="column">column</param>
        Default Friend Overrides ReadOnly Property ReferencedByRows(ByVal table As Integer, ByVal column As Integer) As ReferenceValueList
            Get

                'init
                Dim rows As New ReferenceValueList(True)

                'collect rows of ranges in this column
                For Each range As ReferencedBy.ReferencedByRowsContainerBase In MyRanges
                    If range.ParentRowIndex = column Then
                        range.AppendToRowReferenceList(rows)
                    End If
                Next

                'return
                Return rows

            End Get
        End Property

        ''' <summary>
        ''' referencing rows of columns with a given classification and identity
        ''' </summary>
        ''' <param name="classification">classification of the table</param>
        ''' <param name="identity">identity of the column</param>
        ''' <param name="dataModel">model</param>
        Default Friend Overrides ReadOnly Property ReferencedByRows(ByVal classification As ClassificationBase, ByVal identity As IdentityBase, ByVal dataModel As Model) As ReferenceValueList
            Get

                'init
                Dim referencedColumn As ColumnBase = Nothing
                Dim rows As ReferenceValueList
                Dim referencedTable As Table

                rows = New ReferenceValueList(True)

                'collect rows of matching ranges
                For Each range As ReferencedBy.ReferencedByRowsContainerBase In MyRanges

                    'get table of range
                    referencedTable = dataModel.Tables(range.ParentColumnIndex)

                    'check classification of table
                    If referencedTable.Classifications.Contains(classification.Key) Then

                        'get column of range
                        referencedColumn = referencedTable.Columns.ItemByKeyValue(range.ParentRowIndex)

                        'check identity of column
                        If referencedColumn.Identities.Contains(identity) Then
                            ' A range counts only when its table has the classification and its
                            ' column has the identity; failing either check skips the whole range.
                            range.AppendToRowReferenceList(rows)
                        End If

                    End If

                Next

                'return
                Return rows

            End Get
        End Property

        ''' <summary>
        ''' available cells referencing
        ''' </summary>
        ''' <param name="dataModel">model</param>
        Friend Overrides ReadOnly Property ReferencedByCells(ByVal dataModel As Model) As List(Of Cell)
            Get

                'init
                Dim referencedCell As Cell
                Dim referencedRow As Row
                Dim referencedTable As Table = Nothing
                referencedRow = Nothing
                Dim cells As New List(Of Cell)

                'cycle through ranges
                For Each range As ReferencedBy.ReferencedByRowsContainerBase In MyRanges

                    'get table of range
                    If dataModel.Tables.TryGetTable(range.ParentColumnIndex, referencedTable) Then

                        'cycle through rows of range
                        For Each rowIndex As Integer In range

                            'get cell of row in column of range
                            If referencedTable.TryGetRow(rowIndex, referencedRow) Then
                                ' The column of the range picks the cell; rows the table cannot
                                ' return are skipped without error.
                                referencedCell = referencedRow.Cells(range.ParentRowIndex)
                                ' Cells in any other status are left out, so the result may hold
                                ' fewer cells than Count.
                                If referencedCell.Status = CellStatus.Available Then
                                    cells.Add(referencedCell)
                                End If
                            End If

                        Next

                    End If

                Next

                'return
                Return cells

            End Get
        End Property

#End Region

#Region "methods"

        ''' <summary>
        ''' add row reference
        ''' </summary>
        ''' <param name="table">table</param>
        ''' <param name="column">column</param>
        ''' <param name="row">row</param>
        ''' <remarks>a range is replaced by a larger kind of range when it grows</remarks>
        Friend Sub Add(ByVal table As Integer, ByVal column As Integer, ByVal row As Integer)

            'init
            Dim largeRange As ReferencedBy.ReferencedByRowsContainerSet
            Dim current As ReferencedBy.ReferencedByRowsContainerBase
            Dim smallRange As ReferencedBy.ReferencedByRowsContainer
            Dim index As Integer
            Dim range As ReferencedBy.ReferencedByRowsContainerBase = Nothing
            Dim singleRange As ReferencedBy.ReferencedByRowsSingle

            'search range of column
            For index = 0 To MyRanges.Count - 1
                ' Exit For keeps index on the matching range, so the promotion branches below can
                ' replace it in place through MyRanges(index).
                current = MyRanges(index)
                If current.ParentRowIndex = column Then
                    range = current
                    Exit For
                End If
            Next

            ' No range exists yet for this column, so the first reference starts with the
            ' single-reference kind.
            If range Is Nothing Then

                'add new range
                singleRange = New ReferencedBy.ReferencedByRowsSingle(table, column, row)
                MyRanges.Add(singleRange)

            ElseIf TypeOf range Is ReferencedBy.ReferencedByRowsSingle Then

                'replace by larger range
                singleRange = DirectCast(range, ReferencedBy.ReferencedByRowsSingle)
                ' The new range is built from the single range, so it keeps the existing reference
                ' before the new row is added.
                smallRange = New ReferencedBy.ReferencedByRowsContainer(singleRange)
                smallRange.Add(row)
                ' Replacing at the same index keeps the order of MyRanges, which decides the order
                ' of collected rows.
                MyRanges(index) = smallRange

            ElseIf TypeOf range Is ReferencedBy.ReferencedByRowsContainer Then

                If range.Count >= 10 Then

                    'replace by largest range
                    smallRange = DirectCast(range, ReferencedBy.ReferencedByRowsContainer)
                    ' The largest kind is built from the smaller range, so its rows carry over and
                    ' then the new row is added.
                    largeRange = New ReferencedBy.ReferencedByRowsContainerSet(smallRange)
                    largeRange.Add(row)
                    MyRanges(index) = largeRange

                Else

                    'add to existing range
                    range.Add(row)

                End If

            ElseIf TypeOf range Is ReferencedBy.ReferencedByRowsContainerSet Then

                'add to existing range
                range.Add(row)

            End If

        End Sub

        ''' <summary>
        ''' check existence of row reference
        ''' </summary>
        ''' <param name="table">table</param>
        ''' <param name="column">column</param>
        ''' <param name="row">row</param>
        Friend Overrides Function Contains(ByVal table As Integer, ByVal column As Integer, ByVal row As Integer) As Boolean

            'search ranges
            For Each range As ReferencedBy.ReferencedByRowsContainerBase In MyRanges
                ' Stops at the first range holding the reference; an empty list returns False.
                If range.Contains(column, row) Then
                    Return True
                End If
            Next

            'return
            Return False

        End Function

        ''' <summary>
        ''' deflate structures
        ''' </summary>
        Friend Overrides Sub Deflate()

            'deflate all ranges
            For Each range As ReferencedBy.ReferencedByRowsContainerBase In MyRanges
                ' Each range compacts itself; the list keeps the same number of ranges.
                range.Deflate()
            Next

        End Sub

        ''' <summary>
        ''' remove row reference
        ''' </summary>
        ''' <param name="column">column</param>
        ''' <param name="row">row</param>
        ''' <returns>success</returns>
        ''' <remarks>empty ranges are removed</remarks>
        Friend Function Remove(ByVal column As Integer, ByVal row As Integer) As Boolean

            'init
            Dim range As ReferencedBy.ReferencedByRowsContainerBase = Nothing
            Dim removeRange As Boolean
            ' Stays False when no range holds the column and row, and then the list is left
            ' unchanged.
            Dim removed As Boolean

            'search range holding the reference
            For Each range In MyRanges

                ' A single-reference range holding the pair becomes empty once that pair goes, so
                ' it is dropped whole without calling its Remove.
                If TypeOf range Is ReferencedBy.ReferencedByRowsSingle Then

                    'single reference: remove whole range
                    If range.Contains(column, row) Then
                        removed = True
                        removeRange = True
                        Exit For
                    End If

                ElseIf range.Remove(column, row) Then

                    'remove range if it is empty
                    removed = True
                    ' Empty ranges leave the list, so Count, lookups and the add path never meet a
                    ' range without references.
                    If range.Count = 0 Then
                        removeRange = True
                    End If
                    Exit For

                End If

            Next

            'remove range
            If removeRange Then
                ' Removal waits until after the loop because changing MyRanges inside For Each
                ' would throw. Exit For leaves range on the matching entry, and removeRange is
                ' only set just before Exit For, so range is the right one here.
                MyRanges.Remove(range)
            End If

            'return
            Return removed

        End Function

        ''' <summary>
        ''' close all ranges and release the list
        ''' </summary>
        Friend Overrides Sub Close()

            'close ranges
            For Each range As ReferencedBy.ReferencedByRowsContainerBase In MyRanges
                range.Close()
            Next

            'clear list
            MyRanges.Clear()
            ' After this, every member that walks MyRanges throws NullReferenceException, so the
            ' object must not be used once closed.
            MyRanges = Nothing

        End Sub

#End Region

    End Class

End Namespace
