#Region "Imports"

Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Collections

#End Region

Namespace DataModel

    ''' <summary>
    ''' Represents the collection of all rows of a <see cref="WriteOnceTable">WriteOnceTable</see>.
    ''' </summary>
    Public NotInheritable Class WriteOnceTableRowCollection
        Inherits TableRowCollection

#Region "Declarations"

        ' The rows of the table, accessed by their key values.
        Private _rows As RowStorage.IRowStore

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Creates the row collection of a table.
        ''' </summary>
        Friend Sub New(ByVal owner As Table)
            MyBase.New(owner)
        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' Gets a row by its key value without checking the parameter.
        ''' </summary>
        Friend Overrides ReadOnly Property Item(ByVal rowKeyValue As Integer) As Row
            Get
                ' Nothing is validated here, so callers inside the assembly must pass a key value
                ' that is stored.
                Return _rows.Item(rowKeyValue)
            End Get
        End Property

        ''' <summary>
        ''' Gets a row by its key.
        ''' </summary>
        ''' <param name="key">The key used to access the row.</param>
        Public Overrides ReadOnly Property Item(ByVal key As RowKey) As Row
            Get
                Return _rows.Item(key.Value)
            End Get
        End Property

        ''' <summary>
        ''' Gets the first row in the collection.
        ''' </summary>
        Public Overrides Function First() As Row
            Return _rows.First()
        End Function

        ''' <summary>
        ''' Gets if a row is contained in the collection.
        ''' </summary>
        ''' <param name="key">The key to be checked.</param>
        ''' <returns>True if the key is contained in the collection, false otherwise.</returns>
        Public Overrides ReadOnly Property Contains(ByVal key As RowKey) As Boolean
            Get
                Return _rows.Contains(key.Value)
            End Get
        End Property

        Friend Function TryAddRow( _
            ByVal keyValue As Integer, _
            ByRef foundRow As WriteOnceRow) As Boolean

            Dim rows As RowStorage.IRowStore = Me._rows
            Dim key As Integer = keyValue
            Dim rowValue As Row = foundRow
            Dim found As Boolean = rows.TryGetValue(key, rowValue)
            foundRow = DirectCast(rowValue, WriteOnceRow)
            Return found

        End Function

        ''' <summary>
        ''' Gets a <see cref="ChainedReadOnlyCollection">ChainedReadOnlyCollection</see> of all 
        ''' <see cref="Row">rows</see> of the table in the <see cref="WriteOnceTable">WriteOnceTable</see>.
        ''' </summary>
        Public Overrides ReadOnly Property AsReadOnly() As ChainedReadOnlyCollection(Of Row)
            Get
                Return _rows.ChainedReadOnlyCollection()
            End Get
        End Property

        ''' <summary>
        ''' Gets the number of rows in the collection.
        ''' </summary>
        Public Overrides ReadOnly Property Count() As Integer
            Get
                Return _rows.Count
            End Get
        End Property

#End Region

#Region "Methods"

        ''' <summary>
        ''' Sets the capacity of the internal collection to the actual number of rows contained.
        ''' </summary>
        Public Sub TrimExcess()
            _rows.TrimExcess()
        End Sub

        ''' <summary>
        ''' Initializes the collection.
        ''' </summary>
        Friend Function InitializeStorage(ByVal capacity As Integer) As Boolean
            'Cannot initialize twice
            If Me._rows IsNot Nothing AndAlso Me._rows.Count > 0 Then Return False

            ' Reached when there is no store yet or the existing store holds no rows. An empty
            ' store is simply replaced, so the capacity can still be changed until the first row
            ' is added.
            Me._rows = New RowStorage.IRowStore(Me.GetOwnerTable().GetSize(), capacity)

            Return True
        End Function

#End Region

#Region "Adding rows"

        ''' <summary>
        ''' Adds a new row to the table.
        ''' </summary>
        ''' <returns>The added row.</returns>
        Protected Overrides Function AddInternal() As Row
            ' Every add, including the actor and source overloads, ends in the keyed overload
            ' below. That means sealing and dirty marking happen once per row.
            Return Me.AddInternal(-1)
        End Function

        ''' <summary>
        ''' Adds a new row to the table and registers the actor with the reference geometry of the row.
        ''' </summary>
        ''' <param name="key">The key of the actor.</param>
        ''' <returns>The added row.</returns>
        Protected Overrides Function AddInternal( _
            ByRef key As ActorKey) As Row

            Dim newRow As Row = Me.AddInternal()

            ' The geometry is looked up by the new row's key, so the row must already be added.
            ' The cast throws if the geometry is not a RowReferenceGeometry.
            Dim affectedGeometry = DirectCast(Me.Table.GetReferenceGeometry(newRow.GetKeyValue()), RowReferenceGeometry)

            '
            ' Authorize the actor
            affectedGeometry.AddActor(key)

            Return newRow

        End Function

        ''' <summary>
        ''' Adds a new row to the table and adds the reference geometry of a <see cref="Row">Row</see>
        ''' to the reference geometry of the new row.
        ''' </summary>
        ''' <param name="sourceRow">The row whose reference geometry is added.</param>
        ''' <returns>The added row.</returns>
        Protected Overrides Function AddInternal(ByVal sourceRow As Row) As Row

            ' The row is added before the source is checked, so a row is added even when the
            ' source brings no geometry.
            Dim newRow As Row = Me.AddInternal()

            '
            '  A source without reference geometry adds nothing.
            If Not sourceRow.HasReferenceGeometry Then Return newRow

            ' Reached only when the source has reference geometry. The same cast rule applies to
            ' both geometries.
            Dim newGeometry = DirectCast(Me.Table.GetReferenceGeometry(newRow.GetKeyValue()), RowReferenceGeometry)

            '
            ' Finally update collection
            newGeometry.AddSource(DirectCast(sourceRow.ReferenceGeometry, RowReferenceGeometry))

            Return newRow

        End Function

        ''' <summary>
        ''' Adds a new row to this table and initializes its columns.
        ''' </summary>
        ''' <returns>The added row.</returns>
        Protected Overrides Function AddInternal(ByVal keyValue As Integer) As Row

            If Not Me.Table.Columns.IsReadOnly Then
                ' Columns are sealed before the first row is built, so every row is created
                ' against a fixed set of columns. Once they are read-only, later adds skip this
                ' step.
                Me.Table.Columns.Seal()
            End If

            '
            '  Initialize the row
            Dim newRow = New WriteOnceRow(Me.Table, keyValue, DirectCast(Me.Table, WriteOnceTable).GetWriter())

            ' The row goes into this store before the owner table, and the storage must exist
            ' first. Without a prior InitializeStorage call, _rows is Nothing and this line
            ' throws.
            Me._rows.Add(newRow)
            Me.GetOwnerTable().AddRow(newRow)

            ' Count is read after the add, so only the first row gets True. For example, the first
            ' add gives Count 1 and SetDirty(True), and the second gives Count 2 and
            ' SetDirty(False).
            newRow.SetDirty(Me._rows.Count = 1)

            Return newRow

        End Function

#End Region

#Region "Not supported interfaces"

        ''' <summary>
        ''' Removes the row with the specified key from the collection. Since write once tables
        ''' can not be modified after freeze, this method will throw an exception.
        ''' </summary>
        ''' <param name="key">Key of the row to remove.</param>
        ''' <returns>Nothing.</returns>
        ''' <exception cref="NotSupportedException">Each time this method is called.</exception>
        Public Overrides Function Remove(ByVal key As RowKey) As Boolean
            ' This throws whether or not the key is stored, so rows can never leave the table.
            Throw New NotSupportedException(My.publicMessagesWriteOnceTableModificationsNotSupported)
        End Function

        ''' <summary>
        ''' Removes a row from all columns in a <see cref="Table">Table</see>. 
        ''' Since this type of tables can't be modified after freezing it,
        ''' this operation will throw an exception.
        ''' </summary>
        ''' <exception cref="NotSupportedException">Each time this method is called.</exception>
        Friend Overrides Sub RemoveRowFromInternalCollection(ByVal item As Row)
            Throw New NotSupportedException(My.publicMessagesWriteOnceTableModificationsNotSupported)
        End Sub

        ''' <summary>
        ''' Removes all rows from the collection and restores the empty state.
        ''' Since write once tables can not be modified after freeze, this method will throw an exception.
        ''' </summary>
        ''' <exception cref="NotSupportedException">Each time this method is called.</exception>
        Public Overrides Sub Clear()
            Throw New NotSupportedException(My.publicMessagesWriteOnceTableModificationsNotSupported)
        End Sub

#End Region

#Region "Enumeration"

        ''' <summary>
        ''' Gets the enumerator to enumerate through all rows.
        ''' </summary>
        Public Overrides Function GetEnumerator1() As System.Collections.IEnumerator
            ' The non-generic enumerator shares the store's enumerator, so both give the same rows
            ' in the same order.
            Return Me.GetEnumerator()
        End Function

        ''' <summary>
        ''' Gets the enumerator for IEnumerator(Of Row) to enumerate through all rows.
        ''' </summary>
        Public Overrides Function GetEnumerator() As IEnumerator(Of Row)
            Return Me._rows.GetEnumerator()
        End Function

#End Region

    End Class

End Namespace
