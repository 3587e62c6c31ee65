Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Helpers

Namespace DataModel

    ''' <summary>
    ''' Represents a row in the data model.
    ''' </summary>
    <DebuggerDisplay("{DebuggerDisplayValue}")>
    Partial Public MustInherit Class Row
        Implements IDisposable
        Implements ReferenceGeometry.IWithAppearance3D
        Implements ReferenceGeometry.IWithAppearance3DNodes
        Implements ReferenceGeometry.IWithAppearance2D
        Implements ReferenceGeometry.IWithAppearance2DNodes
        Implements IComparable(Of Row)


#Region "States"

        Private _table As Table

        ''' <summary>
        ''' The keys are copied at construction so that Key, KeyValue, Reference, TableKeyValue,
        ''' equality, hashing and ordering keep working after the table reference is cleared on
        ''' disposal.
        ''' </summary>
        Private ReadOnly _rowKeyValue As Integer
        Private ReadOnly _tableKeyValue As Integer

        ''' <summary>
        ''' Holds the last row key value handed out.
        ''' </summary>
        Private Shared _lastRowKeyValue As Integer


        Private Shared _sync As Object = New Object


        ''' <summary>
        ''' Gets set to True if this row is put into a delete queue.
        ''' </summary>
        Private _isInDeleteQueue As Boolean

        ''' <summary>
        ''' Holds the boolean value indicating whether the current instance
        ''' has been disposed.
        ''' </summary>
        Private _disposed As Boolean

#End Region


#Region "Ctor"

        ''' <summary>
        ''' Creates an instance of <see cref="Row"/>.
        ''' </summary>
        ''' <param name="parent">Parent table.</param>
        ''' <param name="keyValue">Key value of row.</param>
        Friend Sub New(parent As Table, keyValue As Integer)
            Me._table = parent
            ' _table must be assigned before this line because the table key is read from it.
            Me._tableKeyValue = Me._table.KeyValue
            ' The row key is fixed here and never changes for the life of the row.
            Me._rowKeyValue = GetNextRowKey(keyValue)
        End Sub


        ''' <summary>
        ''' Returns the key for a new row. A requested key of -1 gets the next free key;
        ''' any other requested key is used as it is and raises the last key if needed.
        ''' </summary>
        ''' <param name="requestedKey">The requested key value.</param>
        ''' <returns>The row key value.</returns>
        Friend Shared Function GetNextRowKey(requestedKey As Integer) As Integer
            Dim result As Integer
            Static spinLock As System.Threading.SpinLock = New System.Threading.SpinLock()
            Dim lockTaken As Boolean = False

            Try
                spinLock.Enter(lockTaken)

                ' A requested key of -1 means "hand out the next key". Example: with the last key
                ' at 41, a request of -1 returns 42 and leaves the last key at 42.
                If requestedKey = -1 Then
                    System.Threading.Interlocked.Add(Row._lastRowKeyValue, 1)
                    result = Row._lastRowKeyValue
                Else
                    result = requestedKey

                    ' An explicit key only ever raises the shared counter and never lowers it.
                    ' Example: with the last key at 42, a request of 100 returns 100 and moves the
                    ' counter to 100, so the next -1 request gets 101. A request of 7 returns 7
                    ' and leaves the counter at 42. This method does not check whether a requested
                    ' key is already used by another row.
                    If requestedKey > Row._lastRowKeyValue Then
                        System.Threading.Interlocked.Exchange(Row._lastRowKeyValue, requestedKey)
                    End If
                End If
            Finally
                ' Exit is called only when Enter reported that the lock was taken.
                If lockTaken = True Then
                    spinLock.Exit()
                End If
            End Try

            Return result
        End Function

#End Region


#Region "Properties"



        ''' <summary>
        ''' Gets the internal id (RowKey).
        ''' </summary>
        ''' <value>The ID (primary key value).</value>
        Public ReadOnly Property KeyValue() As Integer
            Get
                Return Me._rowKeyValue
            End Get
        End Property


        ''' <summary>
        ''' Gets the <see cref="ReferenceValue" /> that can be used as a reference value within the data model.
        ''' </summary>
        ''' <value>The <see cref="ReferenceValue" /> of the current <see cref="Row" />.</value>
        Public ReadOnly Property Reference() As ReferenceValue
            Get
                Return New ReferenceValue(Me._tableKeyValue, Me._rowKeyValue)
            End Get
        End Property


        ''' <summary>
        ''' Gets the parent table.
        ''' </summary>
        ''' <value>The <see cref="Table"/>.</value>
        Public ReadOnly Property Table() As Table
            Get
                Me.CheckDisposed()
                Return Me._table
            End Get
        End Property


        ''' <summary>
        ''' Gets the internal key of the table.
        ''' </summary>
        ''' <value>
        ''' The key of the row table.
        ''' </value>
        Public ReadOnly Property TableKeyValue() As Integer
            Get
                Return Me._tableKeyValue
            End Get
        End Property


        ''' <summary>
        ''' Gets the <see cref="Model" />.
        ''' </summary>
        ''' <value>The <see cref="Model" />.</value>
        Public ReadOnly Property Model() As Model
            Get
                Me.CheckDisposed()
                Return Me._table.Model
            End Get
        End Property



#End Region


#Region "Deletion queue"

        ''' <summary>
        ''' The flag is one-way: nothing on the row clears it again. DisposeInternal of a referenced
        ''' row leaves the cells of queued rows untouched.
        ''' </summary>
        Public Sub PutIntoDeleteQueue()
            Me._isInDeleteQueue = True
        End Sub


        Public ReadOnly Property IsInDeleteQueue() As Boolean
            Get
                Return Me._isInDeleteQueue
            End Get
        End Property

#End Region


#Region "Shared properties"

        ''' <summary>
        ''' Gets the maximum row key value of all rows in the current session.
        ''' </summary>
        ''' <value>
        ''' The row key value.
        ''' </value>
        Public Shared ReadOnly Property MaxRowKeyValue() As Integer
            Get
                ' The counter is Shared, so the value spans all tables and models in the process.
                ' It holds the highest key handed out or explicitly requested, whichever is
                ' larger.
                Return Row._lastRowKeyValue
            End Get
        End Property

#End Region


#Region "Cells"

        ''' <summary>
        ''' Gets the cells.
        ''' </summary>
        ''' <value>The <see cref="RowCellCollection"/>.</value>
        ''' <remarks>Each kind of row keeps its cells its own way (every concrete row overrides this).</remarks>
        Public MustOverride ReadOnly Property Cells() As RowCellCollection


        ''' <summary>
        ''' Gets a value indicating whether the table holds a cell collection for the current row.
        ''' </summary>
        ''' <value>The boolean value.</value>
        Friend ReadOnly Property HasCells() As Boolean
            Get
                ' Callers check this first so that rows without a cell collection give empty
                ' results.
                Return Me.Cells IsNot Nothing
            End Get
        End Property

#End Region


#Region "References"

        ''' <summary>
        ''' Gets the collection of all <see cref="ReferenceValue"/> that references the current item.
        ''' </summary>
        ''' <returns>
        ''' The <see cref="ReferenceValue"/> collection .
        ''' </returns>
        Private Function GetReferencedByCollection() As ReferenceValueList
            ' A row without cells yields a new empty list, never Nothing.
            If Me.HasCells = True Then
                Return Me.ReferencedByRows
            End If

            Return New ReferenceValueList()
        End Function


        ''' <summary>
        ''' Gets the collection of all <see cref="ReferenceValue"/> that references the current item
        ''' from the table <paramref name="tableKeyValue"/>.
        ''' </summary>
        ''' <param name="tableKeyValue">The table key value.</param>
        ''' <returns>
        ''' The <see cref="ReferenceValue"/> collection .
        ''' </returns>
        Private Function GetReferencedByCollection(tableKeyValue As Integer) As ReferenceValueList
            If Me.HasCells = True Then
                Return Me.ReferencedByRowsOfTable(tableKeyValue)
            End If

            Return New ReferenceValueList()
        End Function


        ''' <summary>
        ''' Gets the collection of all <see cref="ReferenceValue"/> that references the current item.
        ''' </summary>
        ''' <param name="tableIdentity">The table identity.</param>
        ''' <returns>
        ''' The <see cref="ReferenceValue"/> collection .
        ''' </returns>
        Private Function GetReferencedByCollection(tableIdentity As IdentityBase) As ReferenceValueList
            Dim foundTable As Table = Nothing

            If Me.HasCells = True Then
                ' An unknown table identity gives an empty list rather than an exception.
                If Me.Model.Tables.TryGetTable(tableIdentity, foundTable) = False Then
                    Return New ReferenceValueList()
                End If
                Return Me.ReferencedByRowsOfTable(foundTable.KeyValue)

            End If

            Return New ReferenceValueList()
        End Function


        ''' <summary>
        ''' Gets the collection of all <see cref="ReferenceValue"/> that references the current <see cref="Row" />
        ''' from the column <paramref name="columnIdentity"/>.
        ''' </summary>
        ''' <param name="columnIdentity">The column identity.</param>
        ''' <returns>
        ''' The <see cref="ReferenceValue"/> collection .
        ''' </returns>
        Private Function GetReferencedByColumnCollection(columnIdentity As IdentityBase) As ReferenceValueList
            Dim result As New ReferenceValueList()

            ' Every column of the model that uses the identity is looked up in this row's index.
            For Each column As ColumnBase In Me.Model.Identities.GetUsedInColumns(columnIdentity)
                result.Merge(Me.ReferencedByRowsOfColumn(column.TableKeyValue, column.KeyValue))
            Next

            Return result
        End Function


        ''' <summary>
        ''' Gets the collection of all <see cref="ReferenceValue"/> that references the current <see cref="Row" />
        ''' from the column <paramref name="columnIdentity"/> of the tables of classification <paramref name="tableClassification" />.
        ''' </summary>
        ''' <param name="tableClassification">The table classification.</param>
        ''' <param name="columnIdentity">The column identity.</param>
        ''' <returns>
        ''' The <see cref="ReferenceValue"/> collection .
        ''' </returns>
        Private Function GetReferencedByCollection(tableClassification As ClassificationBase, columnIdentity As IdentityBase) As ReferenceValueList
            If Me.HasCells = True Then
                Return Me.ReferencedByRowsOfClassification(tableClassification, columnIdentity)
            End If

            Return New ReferenceValueList()
        End Function


        ''' <summary>
        ''' Gets the collection of all <see cref="ReferenceValue"/> that references the current <see cref="Row" />
        ''' from the column <paramref name="columnKeyValue"/> of the table <paramref name="tableKeyValue" />.
        ''' </summary>
        ''' <param name="tableKeyValue">The key of the table.</param>
        ''' <param name="columnKeyValue">The key of the column.</param>
        ''' <returns>
        ''' The <see cref="ReferenceValue"/> collection .
        ''' </returns>
        Private Function GetReferencedByCollection(tableKeyValue As Integer, columnKeyValue As Integer) As ReferenceValueList
            If Me.HasCells = True Then
                Return Me.ReferencedByRowsOfColumn(tableKeyValue, columnKeyValue)
            End If

            Return New ReferenceValueList()
        End Function


        ''' <summary>
        ''' Empty hook that derived rows may override to react when a reference to this row is
        ''' added.
        ''' </summary>
        Protected Friend Overridable Sub ReferencedByAdded()

        End Sub


        ''' <summary>
        ''' Removes a reference to the current row from the reference index.
        ''' </summary>
        ''' <param name="rowKey">The key of the referencing row.</param>
        ''' <param name="tableKey">The key of the referencing table.</param>
        ''' <param name="columnKey">The key of the referencing column.</param>
        ''' <param name="clearReferencedByCache">True to clear the referenced by cache.</param>
        Friend Sub RemoveRowReference(rowKey As Integer, tableKey As Integer, columnKey As Integer, clearReferencedByCache As Boolean)
            Me.CheckDisposed()

            ' The reference is removed from the parent table's index first; the
            ' ReferencedByRemoved hook runs afterwards.
            Me._table.RowsReferencedBy.RemoveRange(Me.KeyValue, tableKey, columnKey, rowKey)

            Me.ReferencedByRemoved()
        End Sub


        ''' <summary>
        ''' Empty hook that derived rows may override; it runs after a reference to this row has
        ''' been removed from the index.
        ''' </summary>
        Protected Friend Overridable Sub ReferencedByRemoved()

        End Sub

#End Region


#Region "References / Public API"

        ''' <summary>
        ''' Gets the collection of all <see cref="ReferenceValue"/> that references the current item
        ''' as described by the <paramref name="column"/>.
        ''' </summary>
        ''' <value>
        ''' The <see cref="ReferenceValue"/> collection.
        ''' </value>
        Public ReadOnly Property ReferencedBy(column As Columns.ReferencedByColumn) As ReferenceValueList
            Get
                ' The default stays an empty list when the row has no cells or the column's
                ' ReferencedByType matches none of the cases.
                Dim rvList As ReferenceValueList = New ReferenceValueList

                Me.CheckDisposed()

                If Me.HasCells = True Then
                    Select Case column.ReferencedByType
                        Case ReferencedByColumnType.AnyTableAnyColumn
                            rvList = Me.ReferencedBy

                        Case ReferencedByColumnType.TableIdentityAnyColumn
                            rvList = Me.ReferencedBy(column.ReferencedByTableIdentity)

                        Case ReferencedByColumnType.TableIdentityColumnIdentity
                            rvList = Me.ReferencedBy(column.ReferencedByTableIdentity, column.ReferencedByColumnIdentity)

                        Case ReferencedByColumnType.TableClassificationColumnIdentity
                            rvList = Me.ReferencedBy(column.ReferencedByTableClassification, column.ReferencedByColumnIdentity)
                    End Select
                End If

                ' Every result, including the empty default, is connected to this row and column.
                ' DisposeInternal uses IsConnected to choose how a changed list is written back.
                rvList.AssignBacklinks(Me, column)

                Return rvList
            End Get
        End Property


        ''' <summary>
        ''' Gets the collection of all <see cref="ReferenceValue"/> that references this <see cref="Row"/>.
        ''' </summary>
        ''' <value>
        ''' The <see cref="ReferenceValue"/> collection.
        ''' </value>
        Public ReadOnly Property ReferencedBy() As ReferenceValueList
            Get
                Me.CheckDisposed()
                Return Me.GetReferencedByCollection()
            End Get
        End Property


        ''' <summary>
        ''' Gets the collection of all <see cref="ReferenceValue"/> that references the current item.
        ''' </summary>
        ''' <param name="tableKey">The table key.</param>
        ''' <returns>
        ''' The <see cref="ReferenceValue"/> collection .
        ''' </returns>
        Public ReadOnly Property ReferencedBy(tableKey As TableKey) As ReferenceValueList
            Get
                Me.CheckDisposed()
                Return Me.GetReferencedByCollection(tableKey.Value)
            End Get
        End Property


        ''' <summary>
        ''' Gets the collection of all <see cref="ReferenceValue"/> that references the current item.
        ''' </summary>
        ''' <param name="tableIdentity">The table identity.</param>
        ''' <returns>
        ''' The <see cref="ReferenceValue"/> collection .
        ''' </returns>
        Public ReadOnly Property ReferencedBy(tableIdentity As IdentityBase) As ReferenceValueList
            Get
                Me.CheckDisposed()
                Return Me.GetReferencedByCollection(tableIdentity)
            End Get
        End Property


        ''' <summary>
        ''' Gets the collection of all <see cref="ReferenceValue"/> that references the current <see cref="Row" />
        ''' from the column <paramref name="columnKey"/> of the table <paramref name="tableKey" />.
        ''' </summary>
        ''' <param name="tableKey">The key of the table.</param>
        ''' <param name="columnKey">The key of the column.</param>
        ''' <returns>
        ''' The <see cref="ReferenceValue"/> collection .
        ''' </returns>
        Public ReadOnly Property ReferencedBy(tableKey As TableKey, columnKey As ColumnKey) As ReferenceValueList
            Get
                Me.CheckDisposed()
                Return Me.ReferencedByRowsOfColumn(tableKey.Value, columnKey.Value)
            End Get
        End Property


        ''' <summary>
        ''' Gets the collection of all <see cref="ReferenceValue"/> that references the current <see cref="Row" />
        ''' from the column <paramref name="columnIdentity"/> of the table <paramref name="tableIdentity" />.
        ''' </summary>
        ''' <param name="tableIdentity">The table identity.</param>
        ''' <param name="columnIdentity">The Column identity.</param>
        ''' <returns>
        ''' The <see cref="ReferenceValue"/> collection .
        ''' </returns>
        Public ReadOnly Property ReferencedBy(tableIdentity As IdentityBase, columnIdentity As IdentityBase) As ReferenceValueList
            Get
                Me.CheckDisposed()

                Dim result As ReferenceValueList = Nothing
                Dim foundTable As Table = Nothing

                ' An unknown table identity returns an empty list.
                If Me.Model.Tables.TryGetTable(tableIdentity, foundTable) = False Then
                    Return New ReferenceValueList
                End If

                Dim foundColumn As ColumnBase = Nothing

                ' An unknown column identity in a known table also returns an empty list.
                If foundTable.TryGetColumn(columnIdentity, foundColumn) = False Then
                    Return New ReferenceValueList
                End If

                result = Me.GetReferencedByCollection(foundTable.KeyValue, foundColumn.KeyValue)

                Return result
            End Get
        End Property


        ''' <summary>
        ''' Gets the collection of all <see cref="ReferenceValue"/> that references the current <see cref="Row" />
        ''' from the column <paramref name="columnIdentity"/> of the tables of classification <paramref name="tableClassification" />.
        ''' </summary>
        ''' <param name="tableClassification">The table classification.</param>
        ''' <param name="columnIdentity">The Column identity.</param>
        ''' <returns>
        ''' The <see cref="ReferenceValue"/> collection .
        ''' </returns>
        Public ReadOnly Property ReferencedBy(tableClassification As ClassificationBase, columnIdentity As IdentityBase) As ReferenceValueList
            Get
                Me.CheckDisposed()
                Return Me.GetReferencedByCollection(tableClassification, columnIdentity)
            End Get
        End Property


        ''' <summary>
        ''' Gets the collection of all <see cref="ReferenceValue"/> that references the current <see cref="Row" />
        ''' from the column <paramref name="columnIdentity"/>.
        ''' </summary>
        ''' <param name="columnIdentity">The Column identity.</param>
        ''' <returns>
        ''' The <see cref="ReferenceValue"/> collection .
        ''' </returns>
        Public ReadOnly Property ReferencedByColumn(columnIdentity As IdentityBase) As ReferenceValueList
            Get
                Me.CheckDisposed()
                Return Me.GetReferencedByColumnCollection(columnIdentity)
            End Get
        End Property

        ''' <summary>
        ''' Gets the cells which contain references to the current <see cref="Row"/>.
        ''' </summary>
        ''' <value>
        ''' The <see cref="Cell"/> collection.
        ''' </value>
        Public ReadOnly Property ReferencedByCells() As ReadOnlyCollection(Of Cell)
            Get
                ' A row nothing references returns an empty read-only collection rather than Nothing.
                If Me.HasReferencedByData = False Then
                    Return New List(Of Cell)().AsReadOnly
                End If
                Return Me.ReferencedByData.ReferencedByCells(Me.Model).AsReadOnly
            End Get
        End Property



#End Region


#Region "ReferenceGeometry"

        ''' <summary>
        ''' Returns true if the row holds an reference geometry (in any direction 2D / 3D)
        ''' </summary>
        Public ReadOnly Property HasActors() As Boolean
            Get
                Return Me.HasActors3D OrElse Me.HasActors2D
            End Get
        End Property

        ''' <summary>
        ''' Returns true if the row holds an 3D geometry
        ''' </summary>
        Public ReadOnly Property HasActors3D() As Boolean
            Get
                Return Me._table.HasReferenceGeometry3DActorsInternal(Me.KeyValue)
            End Get
        End Property


        ''' <summary>
        ''' Returns true if the row holds an 2D geometry
        ''' </summary>
        Public ReadOnly Property HasActors2D() As Boolean
            Get
                Return Me._table.HasReferenceGeometry2DActorInternal(Me.KeyValue)
            End Get
        End Property


        ''' <summary>
        ''' Returns true if the row holds an reference geometry or reference transformation.
        ''' </summary>
        Public ReadOnly Property HasReferenceGeometry() As Boolean
            Get
                ' A reference transformation alone is enough for this to be true, even without any
                ' reference geometry.
                Return Me._table.HasReferenceGeometry3DInternal(Me.KeyValue) OrElse Me._table.HasReferenceGeometry3DTransformationInternal(Me.KeyValue)
            End Get
        End Property

        ''' <summary>
        ''' Returns true if the row has any reference geometry 3D data
        ''' </summary>
        Public ReadOnly Property HasReferenceGeometry3D() As Boolean
            Get
                Return Me._table.HasReferenceGeometry3DInternal(Me.KeyValue)
            End Get
        End Property

        ''' <summary>
        ''' Returns true if the row has any reference geometry 2D data
        ''' </summary>
        Public ReadOnly Property HasReferenceGeometry2D() As Boolean
            Get
                ' 2D reference geometry is judged by the presence of 2D actors.
                Return Me.HasActors2D()
            End Get
        End Property

        ''' <summary>
        ''' Returns true if the row has any reference transformation data
        ''' </summary>
        Public ReadOnly Property HasTransformation3D() As Boolean
            Get
                Return Me._table.HasReferenceGeometry3DTransformationInternal(Me.KeyValue)
            End Get
        End Property

        ''' <summary>
        ''' Returns the rows 3D reference geometry data, created when the row has none yet
        ''' </summary>
        Public ReadOnly Property ReferenceGeometry3D() As RowReferenceGeometry3D
            Get
                ' Created on first access, so callers can add actors to it.
                Return Me._table.CreateReferenceGeometry3DInternal(Me.KeyValue)
            End Get
        End Property

        ''' <summary>
        ''' Returns the rows 2D reference geometry data, created when the row has none yet
        ''' </summary>
        Public ReadOnly Property ReferenceGeometry2D() As RowReferenceGeometry2D
            Get
                ' Created on first access, so callers can add actors to it.
                Return Me._table.CreateReferenceGeometry2DInternal(Me.KeyValue)
            End Get
        End Property

        ''' <summary>
        ''' Tries to retrieve the 3D reference geometry of the row
        ''' </summary>
        ''' <returns>True if the 3D reference geometry could be retrieved</returns>
        Friend Function TryGetGeometryObjects3D(ByRef value As RowReferenceGeometry3D) As Boolean
            Return Me._table.TryGetRowReferenceGeometry3DInternal(Me.KeyValue, value)
        End Function

        ''' <summary>
        ''' Tries to retrieve the 2D reference geometry of the row
        ''' </summary>
        ''' <returns>True if the 2D reference geometry could be retrieved</returns>
        Friend Function TryGetGeometryObjects2D(ByRef value As RowReferenceGeometry2D) As Boolean
            Return Me._table.TryGetRowReferenceGeometry2DInternal(Me.KeyValue, value)
        End Function

        ''' <summary>
        ''' Returns true if the row has a 3D geometry node to row map
        ''' </summary>
        Public ReadOnly Property HasGeometryNodeToRowMap() As Boolean
            Get
                Return Me.Model.HasGeometryNodeToRowMap(Me.KeyValue)
            End Get
        End Property

        ''' <summary>
        ''' Gets the 3D geometry node to row map, created when the row has none yet (callers add to it)
        ''' </summary>
        Public ReadOnly Property GeometryNodeToRowMap() As ReferenceGeometry.GeometryNodeToRowMap
            Get
                Return Me.Model.GetOrAddGeometryNodeToRowMap(Me.KeyValue)
            End Get
        End Property

        ''' <summary>
        ''' Tries to get the row geometry node to row map.
        ''' </summary>
        ''' <param name="map">The map.</param>
        ''' <returns>True if the map could be retrieved.</returns>
        Public Function TryGetGeometryNodeToRowMap(ByRef map As ReferenceGeometry.GeometryNodeToRowMap) As Boolean
            Return Me.Model.TryGetGeometryNodeToRowMap(Me.KeyValue, map)
        End Function

        ''' <summary>
        ''' Copies the reference geometry and the appearances from the source row passed by parameter to the current row.
        ''' </summary>
        ''' <param name="sourceRow">The source row.</param>
        Protected Friend Sub CopyActorsAndAppearancesFrom(sourceRow As Row)
            ' isCompatible is reused by the 2D and 3D blocks, and each block assigns it on every
            ' branch before reading it.
            Dim isCompatible As Boolean

            ' copy 2D reference geometry and appearances
            If Me.Model.HasReferenceGeometry2D = True Then
                ' The same model is always compatible. A different model is compatible only when
                ' it also has 2D reference geometry under the same key.
                If Me.Model.Equals(sourceRow.Model) = True Then
                    isCompatible = True
                ElseIf sourceRow.Model.HasReferenceGeometry2D = True AndAlso Me.Model.ReferenceGeometry2DKey = sourceRow.Model.ReferenceGeometry2DKey Then
                    isCompatible = True
                Else
                    isCompatible = False
                End If

                If isCompatible = True Then
                    ' Geometry is copied only when the source has some. The appearance overrides
                    ' below are copied whether or not geometry was.
                    If sourceRow.HasReferenceGeometry2D = True Then
                        Me.ReferenceGeometry2D.CopyFrom(sourceRow.ReferenceGeometry2D)
                    End If

                    ' handle appearance2D
                    If sourceRow.HasAppearance2DOverride = True Then
                        ' The override is copied by key, so the key must exist in this row's cube.
                        ' Otherwise SetAppearance2DOverride throws ArgumentException.
                        Me.SetAppearance2DOverride(sourceRow.Appearance2DOverride.Key)
                    End If

                    ' handle appearance2d node override
                    If sourceRow.HasAppearance2DNodeOverride = True Then
                        ' The node entries are copied into this row's own node override object.
                        Me.Appearance2DNodeOverride.CopyFrom(sourceRow.Appearance2DNodeOverride)
                    End If
                End If
            End If

            ' copy 3D reference geometry and appearances
            If Me.Model.HasReferenceGeometry3D = True Then
                If Me.Model.Equals(sourceRow.Model) = True Then
                    isCompatible = True
                ElseIf sourceRow.Model.HasReferenceGeometry3D = True AndAlso Me.Model.ReferenceGeometry3DKey = sourceRow.Model.ReferenceGeometry3DKey Then
                    isCompatible = True
                Else
                    isCompatible = False
                End If

                If isCompatible = True Then
                    ' A source with only a transformation is copied as well, matching
                    ' HasReferenceGeometry.
                    If sourceRow.HasReferenceGeometry3D = True OrElse sourceRow.HasTransformation3D = True Then
                        Me.ReferenceGeometry3D.ReplaceActors(sourceRow.ReferenceGeometry3D)
                    End If

                    ' handle appearance3D
                    If sourceRow.HasAppearance3DOverride = True Then
                        ' Copied by key, so the key must exist in this row's cube, or
                        ' ArgumentException is thrown.
                        Me.SetAppearance3DOverride(sourceRow.Appearance3DOverride.Key)
                    End If

                    ' handle appearance3d node override
                    If sourceRow.HasAppearance3DNodeOverride = True Then
                        Me.Appearance3DNodeOverride.CopyFrom(sourceRow.Appearance3DNodeOverride)
                    End If
                End If
            End If

        End Sub

#End Region


#Region "Appearances"

        ''' <summary>
        ''' Gets a value indicating whether the row has an appearance3D parent.
        ''' </summary>
        ''' <value>Always true.</value>
        Public ReadOnly Property HasAppearance3DParent As Boolean Implements ReferenceGeometry.IWithAppearance3D.HasAppearance3DParent
            Get
                ' A row always has its table as the 3D appearance parent.
                Return True
            End Get
        End Property


        ''' <summary>
        ''' Returns the parent element of the row which defines the 3D appearances
        ''' </summary>
        ''' <value>
        ''' The parent element of the row which has an 3D appearance.
        ''' </value>
        Public ReadOnly Property Appearance3DParent As ReferenceGeometry.IWithAppearance3D Implements ReferenceGeometry.IWithAppearance3D.Appearance3DParent
            Get
                Me.CheckDisposed()
                ' Going through Table makes this throw ObjectDisposedException once the row is
                ' disposed.
                Return Me.Table
            End Get
        End Property


        ''' <summary>
        ''' Returns true if the row has a 3D appearance override
        ''' </summary>
        ''' <value>
        ''' True if an 3D appearance override is set; otherwise, false.
        ''' </value>
        Public ReadOnly Property HasAppearance3DOverride As Boolean Implements ReferenceGeometry.IWithAppearance3D.HasAppearance3DOverride
            Get
                Me.CheckDisposed()
                Return Me._table.HasAppearance3DInternal(Me.KeyValue)
            End Get
        End Property


        ''' <summary>
        ''' Returns the row 3D appearance.
        ''' </summary>
        ''' <value>
        ''' The appearance 3D override.
        ''' </value>
        Public ReadOnly Property Appearance3DOverride As ReferenceGeometry.Appearance3D Implements ReferenceGeometry.IWithAppearance3D.Appearance3DOverride
            Get
                Me.CheckDisposed()
                ' The stored value must be an Appearance3D or Nothing, or the cast throws
                ' InvalidCastException.
                Return Me._table.GetRowAppearance3DInternal(Me.KeyValue)
            End Get
        End Property


        ''' <summary>
        ''' Returns the row 3D appearance without checking the disposed state.
        ''' </summary>
        ''' <returns>The appearance 3D override.</returns>
        Private Function GetRowAppearance3D() As ReferenceGeometry.Appearance3D
            Return Me._table.GetRowAppearance3DInternal(Me.KeyValue)
        End Function


        ''' <summary>
        ''' Sets the 3D appearance.
        ''' </summary>
        ''' <param name="key">The key.</param>
        Public Sub SetAppearance3DOverride(key As String) Implements ReferenceGeometry.IWithAppearance3D.SetAppearance3DOverride
            Me.CheckDisposed()

            ' Nothing and the empty string are both rejected; the message reads "Nothing" in
            ' either case.
            If System.String.IsNullOrEmpty(key) = True Then
                Throw New ArgumentException("Parameter key is Nothing", "key")
            End If

            ' An unknown key throws before anything is removed, so the existing override stays in
            ' place.
            If Me.Table.Model.Cube.Appearances3D.ContainsKey(key) = False Then
                Throw New ArgumentException("Invalid key:" & key, "key")
            End If

            ' The old override is removed only after the new key has passed both checks.
            Me.RemoveAppearance3DOverride()

            Me._table.RegisterRowAppearance3D(Me.KeyValue, Me.Table.Model.Cube.Appearances3D(key))
        End Sub


        ''' <summary>
        ''' Removes the 3D appearance override.
        ''' </summary>
        Public Sub RemoveAppearance3DOverride() Implements ReferenceGeometry.IWithAppearance3D.RemoveAppearance3DOverride
            Me.CheckDisposed()

            Me._table.RemoveRowAppearance3DInternal(Me.KeyValue)
        End Sub


        ''' <summary>
        ''' Tries to get appearance3D color.
        ''' </summary>
        ''' <param name="color">The color.</param>
        ''' <returns>The boolean value.</returns>
        Public Function TryGetAppearance3DColor(ByRef color As System.Drawing.Color) As Boolean Implements ReferenceGeometry.IWithAppearance3D.TryGetAppearance3DColor
            Dim appearance As ReferenceGeometry.Appearance3D = Nothing

            Me.CheckDisposed()

            ' Nothing means the row has no override, and the lookup falls through to the parent.
            appearance = Me._table.GetRowAppearance3DInternal(Me.KeyValue)

            If appearance IsNot Nothing Then
                ' An override that exists but defines no color does not end the search; the table
                ' and its parents decide.
                If appearance.DefinesColor() = True Then
                    color = appearance.Color
                    Return True
                End If
            End If

            Return Me.Appearance3DParent.TryGetAppearance3DColor(color)
        End Function


        ''' <summary>
        ''' Tries to get appearance3D transparency.
        ''' </summary>
        ''' <param name="transparency">The transparency.</param>
        ''' <returns>The boolean value.</returns>
        Public Function TryGetAppearance3DTransparency(ByRef transparency As ReferenceGeometry.Transparency) As Boolean Implements ReferenceGeometry.IWithAppearance3D.TryGetAppearance3DTransparency
            Dim appearance As ReferenceGeometry.Appearance3D = Nothing

            Me.CheckDisposed()

            appearance = Me._table.GetRowAppearance3DInternal(Me.KeyValue)

            If appearance IsNot Nothing Then
                If appearance.DefinesTransparency() = True Then
                    transparency = appearance.Transparency
                    Return True
                End If
            End If

            Return Me.Appearance3DParent.TryGetAppearance3DTransparency(transparency)
        End Function


        ''' <summary>
        ''' Returns the appearance3D info.
        ''' </summary>
        ''' <returns>The <see cref="ReferenceGeometry.Appearance3DInfo"/> instance.</returns>
        Public Function GetAppearance3DInfo() As ReferenceGeometry.Appearance3DInfo Implements ReferenceGeometry.IWithAppearance3D.GetAppearance3DInfo
            Dim info As ReferenceGeometry.Appearance3DInfo = New ReferenceGeometry.Appearance3DInfo()

            Me.ResolveAppearance3DInfo(info)

            Return info
        End Function


        ''' <summary>
        ''' Resolves the color or texture if not already set or overridden.
        ''' </summary>
        ''' <param name="info">The info.</param>
        Friend Sub ResolveAppearance3DInfo(ByRef info As ReferenceGeometry.Appearance3DInfo) Implements ReferenceGeometry.IWithAppearance3D.ResolveAppearance3DInfo
            ' The row override is applied before the parent, so the parent is asked only when
            ' something is still undefined.
            If Me.HasAppearance3DOverride = True Then
                Me.Appearance3DOverride.ResolveInfo(info)

                If info.DefinesAll() = True Then
                    Return
                End If
            End If

            Me.Appearance3DParent.ResolveAppearance3DInfo(info)
        End Sub


        ''' <summary>
        ''' Gets has appearance3D node override.
        ''' </summary>
        ''' <value>The boolean value.</value>
        Public ReadOnly Property HasAppearance3DNodeOverride As Boolean Implements ReferenceGeometry.IWithAppearance3DNodes.HasAppearance3DNodeOverride
            Get
                Return Me._table.HasAppearance3DNodeOverrideInternal(Me.KeyValue)
            End Get
        End Property


        ''' <summary>
        ''' Appearance3d node override.
        ''' </summary>
        ''' <value>The <see cref="ReferenceGeometry.Appearance3DNodeOverride"/> instance.</value>
        Public ReadOnly Property Appearance3DNodeOverride As ReferenceGeometry.Appearance3DNodeOverride Implements ReferenceGeometry.IWithAppearance3DNodes.Appearance3DNodeOverride
            Get
                Return Me._table.GetRowAppearance3DNodeOverrideInternal(Me.KeyValue)
            End Get
        End Property


        ''' <summary>
        ''' Gets the appearance3D info by nodekey.
        ''' </summary>
        ''' <param name="nodeKey">The node key.</param>
        ''' <returns>The <see cref="ReferenceGeometry.Appearance3DInfo"/> instance.</returns>
        Public Function GetAppearance3DNodeInfo(nodeKey As Geometry3DNodeKey) As ReferenceGeometry.Appearance3DInfo Implements ReferenceGeometry.IWithAppearance3DNodes.GetAppearance3DNodeInfo
            Dim info As ReferenceGeometry.Appearance3DInfo = New ReferenceGeometry.Appearance3DInfo()

            Me.ResolveAppearance3DNodeInfo(nodeKey, info)

            Return info
        End Function


        ''' <summary>
        ''' Resolves the appearance3D node info.
        ''' </summary>
        ''' <param name="nodeKey">The node key.</param>
        ''' <param name="info">The <see cref="ReferenceGeometry.Appearance3DInfo"/> instance.</param>
        Public Sub ResolveAppearance3DNodeInfo(nodeKey As Geometry3DNodeKey, ByRef info As ReferenceGeometry.Appearance3DInfo) Implements ReferenceGeometry.IWithAppearance3DNodes.ResolveAppearance3DNodeInfo
            Dim appearance As ReferenceGeometry.Appearance3D = Nothing

            ' A node entry for this node key takes precedence over the row override, and only one
            ' of the two is applied. If a node entry exists, the row override is skipped even when
            ' the node entry leaves parts undefined. Those parts then fall through to the table,
            ' model and cube.
            If Me.HasAppearance3DNodeOverride = True AndAlso Me.Appearance3DNodeOverride.TryGetValue(nodeKey, appearance) = True Then
                appearance.ResolveInfo(info)
            ElseIf Me.HasAppearance3DOverride = True Then
                appearance = Me.Appearance3DOverride
                appearance.ResolveInfo(info)
            End If

            If info.DefinesAll() = True Then
                Return
            End If

            ' Unlike ResolveAppearance3DInfo, this walks the table, model and cube directly
            ' instead of asking Appearance3DParent. It stops at the first level after which
            ' everything is defined.
            If Me.Table.HasAppearance3DOverride = True Then
                Me.Table.Appearance3DOverride.ResolveInfo(info)
            End If

            If info.DefinesAll() = True Then
                Return
            End If

            If Me.Model.HasAppearance3DOverride = True Then
                ' The model's override is cast to Appearance3D before resolving, so it must be
                ' one.
                Me.Model.Appearance3DOverride.ResolveInfo(info)
            End If

            If info.DefinesAll() = True Then
                Return
            End If

            If Me.Model.Cube.HasAppearance3DOverride = True Then
                ' The cube is the last level. Anything still undefined after it stays undefined in
                ' info.
                Me.Model.Cube.Appearance3DOverride.ResolveInfo(info)
            End If
        End Sub

#Region "Appearances 2D"

        ''' <summary>
        ''' Gets a value indicating whether the row has an appearance2D parent.
        ''' </summary>
        ''' <value>Always true.</value>
        Public ReadOnly Property HasAppearance2DParent As Boolean Implements ReferenceGeometry.IWithAppearance2D.HasAppearance2DParent
            Get
                Return True
            End Get
        End Property


        ''' <summary>
        ''' Returns the parent element of the row which defines the 2D appearances.
        ''' </summary>
        ''' <value>
        ''' The parent element of the row which has a 2D appearance.
        ''' </value>
        Public ReadOnly Property Appearance2DParent As ReferenceGeometry.IWithAppearance2D Implements ReferenceGeometry.IWithAppearance2D.Appearance2DParent
            Get
                Me.CheckDisposed()
                ' Going through Table makes this throw ObjectDisposedException once the row is
                ' disposed.
                Return Me.Table
            End Get
        End Property


        ''' <summary>
        ''' Returns true if the row has a 2D appearance override.
        ''' </summary>
        ''' <value>
        ''' True if a 2D appearance override is set; otherwise, false.
        ''' </value>
        Public ReadOnly Property HasAppearance2DOverride As Boolean
            Get
                Me.CheckDisposed()

                Return Me._table.HasAppearance2DInternal(Me.KeyValue)
            End Get
        End Property

        ''' <summary>
        ''' Returns the row 2D appearance.
        ''' </summary>
        ''' <value>
        ''' The appearance2D override.
        ''' </value>
        Public ReadOnly Property Appearance2DOverride As ReferenceGeometry.Appearance2D
            Get
                Me.CheckDisposed()
                ' The stored value must be an Appearance2D or Nothing, or the cast throws
                ' InvalidCastException.
                Return Me._table.GetRowAppearance2DInternal(Me.KeyValue)
            End Get
        End Property


        ''' <summary>
        ''' Sets the 2D appearance.
        ''' </summary>
        ''' <param name="key">The key.</param>
        Public Sub SetAppearance2DOverride(key As String) Implements ReferenceGeometry.IWithAppearance2D.SetAppearance2DOverride
            Me.CheckDisposed()

            ' Nothing and the empty string are both rejected; the message reads "Nothing" in
            ' either case.
            If System.String.IsNullOrEmpty(key) = True Then
                Throw New ArgumentException("Parameter key is Nothing", "key")
            End If

            ' An unknown key throws before anything is removed, so the existing override stays in
            ' place.
            If Me.Table.Model.Cube.Appearances2D.ContainsKey(key) = False Then
                Throw New ArgumentException("Invalid key:" & key, "key")
            End If

            Me.RemoveAppearance2DOverride()

            Me._table.RegisterRowAppearance2D(Me.KeyValue, Me.Table.Model.Cube.Appearances2D.Item(key))
        End Sub


        ''' <summary>
        ''' Removes the 2D appearance override.
        ''' </summary>
        Public Sub RemoveAppearance2DOverride() Implements ReferenceGeometry.IWithAppearance2D.RemoveAppearance2DOverride
            Me.CheckDisposed()

            Me._table.RemoveRowAppearance2DInternal(Me.KeyValue)
        End Sub


        ''' <summary>
        ''' Gets the appearance 2D info.
        ''' </summary>
        ''' <returns>The <see cref="ReferenceGeometry.Appearance2DInfo"/> instance.</returns>
        Public Function GetAppearance2DInfo() As ReferenceGeometry.Appearance2DInfo Implements ReferenceGeometry.IWithAppearance2D.GetAppearance2DInfo
            Dim info As ReferenceGeometry.Appearance2DInfo = New ReferenceGeometry.Appearance2DInfo()
            Me.ResolveAppearance2DInfo(info)
            Return info
        End Function


        ''' <summary>
        ''' Resolves the appearance 2D info.
        ''' </summary>
        ''' <param name="info">The <see cref="ReferenceGeometry.Appearance2DInfo"/> instance.</param>
        Public Sub ResolveAppearance2DInfo(ByRef info As ReferenceGeometry.Appearance2DInfo) Implements ReferenceGeometry.IWithAppearance2D.ResolveAppearance2DInfo
            ' The row override is applied first, then the table through Appearance2DParent fills
            ' what is left.
            Me.Appearance2DOverride.ResolveInfo(info)

            If info.DefinesAll() = True Then
                Return
            End If

            Me.Appearance2DParent.ResolveAppearance2DInfo(info)
        End Sub


        ''' <summary>
        ''' Gets has appearance2d node override.
        ''' </summary>
        ''' <value>The boolean value.</value>
        Public ReadOnly Property HasAppearance2DNodeOverride As Boolean Implements ReferenceGeometry.IWithAppearance2DNodes.HasAppearance2DNodeOverride
            Get
                Return Me._table.HasAppearance2DNodeOverrideInternal(Me.KeyValue)
            End Get
        End Property


        ''' <summary>
        ''' Gets the appearance2d node override.
        ''' </summary>
        ''' <value>The <see cref="ReferenceGeometry.Appearance2DNodeOverride"/> instance.</value>
        Public ReadOnly Property Appearance2DNodeOverride As ReferenceGeometry.Appearance2DNodeOverride Implements ReferenceGeometry.IWithAppearance2DNodes.Appearance2DNodeOverride
            Get
                Return Me._table.GetRowAppearance2DNodeOverrideInternal(Me.KeyValue)
            End Get
        End Property


        ''' <summary>
        ''' Gets the appearance2d info by nodekey.
        ''' </summary>
        ''' <param name="nodeKey">The node key.</param>
        ''' <returns>The <see cref="ReferenceGeometry.Appearance2DInfo"/> instance.</returns>
        Public Function GetAppearance2DNodeInfo(nodeKey As Geometry2DNodeKey) As ReferenceGeometry.Appearance2DInfo Implements ReferenceGeometry.IWithAppearance2DNodes.GetAppearance2DNodeInfo
            Dim info As ReferenceGeometry.Appearance2DInfo = New ReferenceGeometry.Appearance2DInfo()
            Me.ResolveAppearance2DNodeInfo(nodeKey, info)
            Return info
        End Function


        ''' <summary>
        ''' Resolves the Appearance2DNodeInfo for the provided node key.
        ''' </summary>
        ''' <param name="nodeKey">The <see cref="Geometry2DNodeKey"/> telling which appearance info is to be resolved.</param>
        ''' <param name="info">The <see cref="ReferenceGeometry.Appearance2DInfo"/>.</param>
        Public Sub ResolveAppearance2DNodeInfo(nodeKey As Geometry2DNodeKey, ByRef info As ReferenceGeometry.Appearance2DInfo) Implements ReferenceGeometry.IWithAppearance2DNodes.ResolveAppearance2DNodeInfo
            Dim appearance As ReferenceGeometry.Appearance2D = Nothing

            ' The node entry wins over the row override and excludes it, as in the 3D case.
            ' Anything it leaves undefined is taken from the table, then the model, then the cube.
            If Me.HasAppearance2DNodeOverride = True AndAlso Me.Appearance2DNodeOverride.TryGetValue(nodeKey, appearance) = True Then
                appearance.ResolveInfo(info)
            ElseIf Me.HasAppearance2DOverride = True Then
                appearance = Me.Appearance2DOverride
                appearance.ResolveInfo(info)
            End If

            If info.DefinesAll() = True Then
                Return
            End If

            If Me.Table.HasAppearance2DOverride = True Then
                Me.Table.Appearance2DOverride.ResolveInfo(info)
            End If

            If info.DefinesAll() = True Then
                Return
            End If

            If Me.Model.HasAppearance2DOverride = True Then
                Me.Model.Appearance2DOverride.ResolveInfo(info)
            End If

            If info.DefinesAll() = True Then
                Return
            End If

            If Me.Model.Cube.HasAppearance2DOverride = True Then
                Me.Model.Cube.Appearance2DOverride.ResolveInfo(info)
            End If
        End Sub

#End Region

#End Region


#Region "Equals and HashCode"

        ''' <summary>
        ''' Equals the left model item row and the right model item row.
        ''' </summary>
        ''' <param name="left">The left <see cref="Row"/>.</param>
        ''' <param name="right">The right <see cref="Row"/>.</param>
        ''' <returns>The boolean value.</returns>
        Public Shared Operator =(left As Row, right As Row) As Boolean
            ' Two Nothing operands are equal, and Nothing is never equal to a row. Otherwise the
            ' row keys decide.
            If left Is Nothing = False Then
                If left.Equals(right) Then Return True
            Else
                If right Is Nothing Then
                    Return True
                End If
            End If
            Return False
        End Operator


        ''' <summary>
        ''' Not equals function.
        ''' </summary>
        ''' <param name="left">The left</param>
        ''' <param name="right">The right.</param>
        ''' <returns>The boolean value.</returns>
        Public Shared Operator <>(left As Row, right As Row) As Boolean
            Return Not (left = right)
        End Operator


        ''' <summary>
        ''' Gets the hash code.
        ''' </summary>
        ''' <returns>Returns an Integer that contains the hash code for this instance.</returns>
        Public Overrides Function GetHashCode() As Integer
            ' Equality and hashing use only the row key, not the table key, so both stay
            ' consistent with each other.
            Return Me._rowKeyValue.GetHashCode()
        End Function






        ''' <summary>
        ''' Equals the current row with the other row using the specific set of columns.
        ''' </summary>
        ''' <param name="other">The row to compare with the current row instance.</param>
        ''' <param name="filter">The column collection that the data rows must be equal in.</param>
        ''' <returns>
        ''' True if the rows has the same values in the cells of the passed column collection;
        ''' otherwise, false.
        ''' </returns>
        Public Overloads Function Equals(other As Row, filter As ColumnCollection) As Boolean
            Me.CheckDisposed()

            ' never equal if [other] is nothing
            If other Is Nothing Then
                Return False
            End If

            ' a row of one table cannot be equal to a row of another table
            If Me.Table <> other.Table Then
                Return False
            End If

            ' equal if row key value is equal
            If Me.KeyValue = other.KeyValue Then
                Return True
            End If

            ' without filter all table columns are compared, otherwise only
            ' those columns that are contained in the column collection instance.
            For Each tableColumn As ColumnBase In Me.Table.Columns
                Dim containedInFilter As Boolean

                If filter IsNot Nothing Then
                    containedInFilter = filter.Contains(tableColumn)
                Else
                    containedInFilter = True
                End If

                If containedInFilter = True Then
                    If (Me.Cells(tableColumn.Key) = other.Cells(tableColumn.Key)) = False Then
                        Return False
                    End If
                End If
            Next

            Return True
        End Function


        ''' <summary>
        ''' Compare to.
        ''' </summary>
        ''' <param name="other">The other.</param>
        ''' <returns>The integer value.</returns>
        Public Function CompareTo(other As Row) As Integer Implements IComparable(Of Row).CompareTo
            ' Rows sort by row key alone, matching Equals.
            Return Me._rowKeyValue.CompareTo(other._rowKeyValue)
        End Function

#End Region


#Region "IDisposable"

        ''' <summary>
        ''' Gets the debugger display value.
        ''' </summary>
        ''' <value>
        ''' The debugger display value.
        ''' </value>
        <EditorBrowsable(EditorBrowsableState.Never)>
        Public ReadOnly Property DebuggerDisplayValue() As String
            Get
                ' Table throws once the row is disposed, so the debugger shows the exception
                ' message instead of the name and key.
                Try
                    Return System.String.Format("{0}.{1}", Me.Table.Name, Me.KeyValue)

                Catch ex As Exception
                    Return ex.Message
                End Try
            End Get
        End Property


        ''' <summary>
        ''' Returns true if this object has been disposed.
        ''' </summary>
        Public ReadOnly Property IsDisposed() As Boolean
            Get
                Return Me._disposed
            End Get
        End Property


        ''' <summary>
        ''' Disposes this instance of Row by removing itself
        ''' from its internal table collection instance.
        ''' </summary>
        Public Overridable Sub Dispose() Implements IDisposable.Dispose
            ' Dispose only asks the table's row collection to remove this row. It does not clear
            ' references or set the disposed flag itself. Once the row is disposed, calling it
            ' again does nothing.
            If IsDisposed = False Then
                Me._table.Rows.Remove(Me.Key)
            End If
        End Sub


        ''' <summary>
        ''' Removes the references to the current row and releases the row data held by the table.
        ''' </summary>
        Friend Sub DisposeInternal()
            Dim referencingCells As List(Of Cell) = Nothing

            ' Repeated calls return at once, so references are cleaned up only once.
            If Me.IsDisposed = True Then
                Return
            End If

            ' retrieve the cells that reference the current row
            If Me.Model.IsClearingAllRows = False Then
                ' A table without a referenced-by index is searched for cells holding this row's
                ' reference. Otherwise the row's referenced-by index gives the referencing cells. A
                ' row nothing references in a table that keeps the index yields no list, and the
                ' cleanup below is skipped.
                If Me.Table.AllowReferencedBy = False Then
                    referencingCells = Me.Table.GetCellReferentes(Me.Reference)
                ElseIf Me.HasReferencedByData = True Then
                    referencingCells = Me.ReferencedByData.ReferencedByCells(Me.Model)
                End If
            End If

            If referencingCells IsNot Nothing Then
                ' Cells are disposed after the loop, not while the referencing cells are being
                ' walked.
                Dim cellsToDispose As List(Of Cell) = New List(Of Cell)

                ' remove the reference to the current row from the referencing cells
                For Each referencingCell As Cell In referencingCells
                    ' Cells whose row is queued for deletion are left as they are.
                    If referencingCell.Row.IsInDeleteQueue = False Then
                        ' A cell holding a single reference to this row has nothing left after
                        ' removal, so the whole cell goes.
                        If TypeOf referencingCell.Value Is ReferenceValue Then
                            cellsToDispose.Add(referencingCell)
                        ElseIf TypeOf referencingCell.Value Is ReferenceValueList Then
                            Dim references As ReferenceValueList = CType(referencingCell.Value, ReferenceValueList)

                            ' Example: a list holding another row and this row is reduced to the
                            ' other row and written back. A list holding only this row becomes
                            ' empty, and its cell is disposed.
                            If references.Remove(Me.Reference, False) = True Then
                                If references.Count = 0 Then
                                    cellsToDispose.Add(referencingCell)
                                ElseIf references.IsConnected = True Then
                                    referencingCell.Table.CommitReferenceValueList(referencingCell, references)
                                Else
                                    referencingCell.Row.Cells.Add(referencingCell.Column.Key, references)
                                End If
                            End If
                        End If
                    End If
                Next

                ' dispose the cells that have no references left
                For Each referencingCell As Cell In cellsToDispose
                    referencingCell.Dispose()
                Next

                ' The referenced-by entry of this row exists only in tables that keep the index.
                If Me.Table.AllowReferencedBy = True Then
                    Me._table.RemoveReferencedBy(Me.KeyValue)
                End If
            End If

            ' The model, its views and its row groups are told by the caller: TableRowCollection.Remove
            ' calls Model.OnRowRemoved with this row's reference once this method has run.

            ' remove the appearances and the reference geometry of the row
            Me._table.RemoveRowAppearance2DInternal(Me.KeyValue)
            ' The row's overrides and geometry live in tables of the parent table keyed by the row
            ' key. They are removed here because nothing else on the row releases them.
            Me._table.RemoveAppearance2DNodeOverrideInternal(Me.KeyValue)
            Me._table.RemoveRowAppearance3DInternal(Me.KeyValue)
            Me._table.RemoveAppearance3DNodeOverrideInternal(Me.KeyValue)
            Me._table.RemoveRowReferenceGeometry3DInternal(Me.KeyValue)
            Me._table.RemoveRowReferenceGeometry2DInternal(Me.KeyValue)

            ' dispose all cells
            Me.Cells.SetDisposed()

            ' The row is taken out of the internal collection directly, not through Rows.Remove,
            ' which is what Dispose calls.
            Me._table.Rows.RemoveRowFromInternalCollection(Me)

            ' The node-to-row lookup is held by the model, not the table, so it is removed
            ' separately by row key.
            Me.Model.RemoveGeometryNodeToRowMap(Me._rowKeyValue)

            ' remove row reference
            Me._table = Nothing

            ' The flag is set last because every step above reads Model or Table, and both throw
            ' through CheckDisposed once the row counts as disposed.
            Me._disposed = True
        End Sub


        ''' <summary>
        ''' Unlike DisposeInternal, this clears no references, appearances, geometry or
        ''' registrations. It only disposes the cells, drops the table and marks the row disposed,
        ''' and it does not check whether the row is already disposed.
        ''' </summary>
        Friend Overridable Sub DisposeAll()
            Me.Cells.DisposeAll()

            Me._table = Nothing

            Me._disposed = True
        End Sub


        ''' <summary>
        ''' Used by inheriting classes to check whether the internal member items 
        ''' has been actually disposed.
        ''' </summary>
        Protected Sub CheckDisposed()
            ' The message carries the runtime type name, so derived rows report their own type.
            If Me.IsDisposed = True Then
                Throw New ObjectDisposedException(Me.GetType().FullName)
            End If
        End Sub

#End Region

    End Class
End Namespace
