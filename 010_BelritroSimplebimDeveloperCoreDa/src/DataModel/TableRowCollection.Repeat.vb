' Adds rows to a table's collection and ties each new row into the owning model. Each Add overload
' builds the row through an AddInternal overload, registers its row id with the owner table's
' model, and then hands the row to every model view. The collection holds its owner table and a
' disposed flag, which SetDisposed and DisposeAll clear and set.
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace DataModel

    Partial Public MustInherit Class TableRowCollection
        Implements IEnumerable(Of Row)

#Region " Fields "

        Private ownerTable As Table

#End Region

#Region " Constructor "

        ''' <summary>
        ''' Main constructor
        ''' </summary>
        Friend Sub New(table As Table)
            ' The owner table is the only route to the model, for both key registration and view
            ' notification.
            ownerTable = table
        End Sub

        Friend Sub New(table As Table, capacity As Integer)
            Me.New(table)
        End Sub

#End Region

#Region " Public Sub "

        Public Function Add() As Row
            Dim row As Row = AddInternal()
            ' The key is registered before any view is told of the row, so views receive a row the
            ' model already knows.
            GetOwnerTable.Model.RegisterRowKey(row.GetRowId)
            NotifyModelViews(row)
            Return row
        End Function

        Public Function Add(ByRef actorKey As ActorKey) As Row
            Dim row As Row = AddInternal(actorKey)
            GetOwnerTable.Model.RegisterRowKey(row.GetRowId)
            NotifyModelViews(row)
            Return row
        End Function

        Public Function Add(sourceRow As Row) As Row
            Dim row As Row = AddInternal(sourceRow)
            GetOwnerTable.Model.RegisterRowKey(row.GetRowId)
            NotifyModelViews(row)
            Return row
        End Function

        ''' <summary>
        ''' Registers the key like the Add overloads but does not notify model views, so no view
        ''' learns of this row.
        ''' </summary>
        Public Function AddUnsafe(keyValue As Integer) As Row
            Dim row As Row = AddInternal(keyValue)
            GetOwnerTable.Model.RegisterRowKey(row.GetRowId)
            Return row
        End Function

        Friend Overridable Sub SetDisposed()
            ' The guard makes repeat calls leave the state unchanged.
            If Not _isDisposed Then
                Me.ownerTable = Nothing
                _isDisposed = True
            End If
        End Sub

        Friend Overridable Sub DisposeAll()
            ' Every row is disposed before the owner table is dropped, and the collection is
            ' marked disposed even if it already was.
            For Each r As Belritro.simplebim.Developer.Core.DataCube.DataModel.Row In Me
                r.DisposeAll()
            Next
            Me.ownerTable = Nothing
            _isDisposed = True
        End Sub

        Friend Sub NotifyModelViews(row As Row)
            ' With no view list, the row is simply not announced.
            If Me.ownerTable.Model.ModelViews IsNot Nothing Then
                For Each View As Belritro.simplebim.Developer.Core.DataCube.DataModelView.ModelView In Me.ownerTable.Model.ModelViews
                    View.AddRow(row)
                Next
            End If
        End Sub

#End Region

#Region " Properties "

        Friend ReadOnly Property GetOwnerTable As Table
            Get
                Return ownerTable
            End Get
        End Property

        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return _isDisposed
            End Get
        End Property

#End Region

#Region " Methods "

        Protected Sub CheckDisposed()
            If IsDisposed Then
                ' The message carries the runtime type's full name, so a derived collection
                ' reports its own type.
                Throw New ObjectDisposedException(MyBase.GetType().FullName)
            End If
        End Sub

#End Region

    End Class

End Namespace
