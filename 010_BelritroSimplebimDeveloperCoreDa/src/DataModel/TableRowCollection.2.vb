Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace DataModel
    Partial Public MustInherit Class TableRowCollection
        Implements IEnumerable(Of Row)

        Friend Sub New(table As Table)
            _table = table
        End Sub

        Friend Sub New(table As Table, capacity As Integer)
            Me.New(table)
        End Sub

        ''' <summary>
        ''' Erzeugt eine neue Zeile.
        ''' </summary>
        ''' <returns>Die erzeugte neue Zeile</returns>
        Public Overloads Function Add() As Row
            Dim row = AddInternal()
            ' Every new row is registered with the owning model right after creation, as in each
            ' Add overload.
            _table.Model.RegisterRow(row)
            Return row
        End Function

        ''' <summary>
        ''' Erzeugt eine neue Zeile.
        ''' </summary>
        ''' <returns>Die erzeugte neue Zeile</returns>
        Public Overloads Function Add(ByRef actorKey As ActorKey) As Row
            Dim row = AddInternal(actorKey)
            _table.Model.RegisterRow(row)
            Return row
        End Function


        ''' <summary>
        ''' Erzeugt als Kopie der übergebenen Zeile eine neue Zeile.
        ''' </summary>
        ''' <returns>Die erzeugte neue Zeile</returns>
        Public Overloads Function Add(sourceRow As Row) As Row
            Dim row = AddInternal(sourceRow)
            _table.Model.RegisterRow(row)
            Return row
        End Function


        ''' <summary>
        ''' Erzeugt eine neue Zeile, wobei keine Kontrolle durchgeführt wird, ob diese Zeile bereits existiert! Diese Methode führt zu schnellerer Iteration
        ''' bei der Erzeugung von vielen Zeilen, erhöht aber das Risiko für inkonsistente Daten.
        ''' </summary>
        ''' <returns>Die erzeugte neue Zeile</returns>
        Public Overloads Function AddUnsafe(keyValue As Integer) As Row
            ' No check is made here for an existing row with this keyValue, so a repeated number
            ' is not rejected.
            Dim row = AddInternal(keyValue)
            _table.Model.RegisterRow(row)
            Return row
        End Function

        ''' <summary>
        ''' Löscht eine Zeile, die durch den übergebenen Zeilenschlüssel identifiziert wird.
        ''' </summary>
        ''' <returns>Wert, der angibt, ob die Operation erfolgreich war.</returns>
        Public Function Remove(key As RowKey) As Boolean
            Dim removedRow As Row = Nothing
            ' Returns False without changes when the key is absent, or when RemoveInternal
            ' declines the removal.
            If Contains(key) = False Then Return False
            removedRow = Me(key)
            If RemoveInternal(key) = False Then Return False
            ' The reference is read before the row is marked disposed, and deleted from the model
            ' only after the row has left this collection.
            Dim reference As ReferenceValue = removedRow.Reference
            removedRow.SetDisposed()
            _table.Model.DeleteReference(reference)
            Return True
        End Function

        Friend _table As Table
        ''' <summary>
        ''' Returns Nothing once the collection has been disposed.
        ''' </summary>
        Friend ReadOnly Property Table() As Table
            Get
                Return _table
            End Get
        End Property

        Friend Overridable Sub SetDisposed()
            ' Repeated calls return early, leaving the state unchanged.
            If _isDisposed Then Exit Sub
            _table = Nothing
            _isDisposed = True
        End Sub

        Private _isDisposed As Boolean

        Friend Overridable Sub DisposeAll()
            ' Each row disposes its own contents before this collection drops its table link.
            For Each row As Row In Me
                row.DisposeAll()
            Next
            _table = Nothing
            _isDisposed = True
        End Sub

        Public ReadOnly Property IsDisposed() As Boolean
            Get
                Return _isDisposed
            End Get
        End Property

        Protected Sub CheckDisposed()
            If IsDisposed Then
                ' The runtime type name is used, so derived collections report their own name.
                Throw New ObjectDisposedException(Me.GetType().FullName)
            End If
        End Sub

    End Class
End Namespace
