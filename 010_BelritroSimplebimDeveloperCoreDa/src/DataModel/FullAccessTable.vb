' Table whose rows live in a FullAccessTableRowCollection that the table owns and creates in each
' constructor. Row lookups, capacity setting, optimisation and disposal are passed on to that
' collection. Cells are enumerated per column with a FullAccessColumnCellEnumerator.
#Region "Imports namespaces"
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns

#End Region

Namespace DataModel

''' <summary>Provides full access to the table structure including the possibility
''' to add, remove or change single rows.</summary>
<System.Diagnostics.DebuggerDisplay("Name = {Name}")>
Partial Public NotInheritable Class FullAccessTable
    Inherits Table

    ''' <summary>
    ''' Created in both constructors and set to Nothing once the table is disposed.
    ''' </summary>
    Private fRows As FullAccessTableRowCollection

    Friend Sub New(ByVal identity As Identification.IdentityBase, ByVal parent As Model, ByVal keyValue As Integer, ByVal initialColumnCapacity As Integer)
        MyBase.New(identity, parent, keyValue, initialColumnCapacity)
        fRows = New FullAccessTableRowCollection(Me)
    End Sub

    ''' <summary>
    ''' Converts another table: the rows are moved over with their keys and cells.
    ''' </summary>
    Friend Sub New(ByVal source As Table)
        MyBase.New(source)
        ' The collection is sized to the source row count before any rows are added.
        fRows = New FullAccessTableRowCollection(Me, source.Rows.Count)
        For Each sourceRow As Row In source.Rows
            ' Rows are added in the order the source enumerates them.
            fRows.AddOrMoveRow(sourceRow)
        Next
    End Sub

    ''' <summary>
    ''' A table counts as empty when it has no rows, and also when rows exist but no column holds
    ''' any value.
    ''' </summary>
    Public Overrides ReadOnly Property IsEmpty As Boolean
        Get
            CheckDisposed()
            If fRows.Count = 0 Then
                Return True
            End If
            For Each column As ColumnBase In Me.Columns
                If column.HasValues Then
                    Return False
                End If
            Next
            Return True
        End Get
    End Property

#Region "Public methods"
    ''' <summary>
    ''' Delegates to the row collection and returns its Boolean result unchanged.
    ''' </summary>
    Public Function SetInitialRowCapacity(capacity As Integer) As Boolean
        Return fRows.ResetIfEmpty(capacity)
    End Function

#End Region

    Public Overrides ReadOnly Property TableType As TableType
        Get
            Return Simplebim.Developer.Core.DataCube.DataModel.TableType.FullAccess
        End Get
    End Property

    Public Overrides ReadOnly Property Rows As TableRowCollection
        Get
            CheckDisposed()
            Return fRows
        End Get
    End Property


    ''' <summary>
    ''' Both overloads look rows up by integer key value, and the public overload unwraps the RowKey
    ''' first.
    ''' </summary>
    Friend Overrides Function TryGetRow(rowKeyValue As Integer, ByRef item As Row) As Boolean
        Return fRows.TryGetRow(rowKeyValue, item)
    End Function

    Public Overrides Function TryGetRow(key As Identification.RowKey, ByRef item As Row) As Boolean
        Return fRows.TryGetRow(key.Value, item)
    End Function

    Friend Overrides Function GetColumnCellEnumerator(column As ColumnBase) As IEnumerator(Of Cell)
        Return New FullAccessColumnCellEnumerator(column)
    End Function


    Public Overrides Function Optimize() As Long
        fRows.Optimize()
    End Function

    Public Overrides Sub Dispose()
        ' A second Dispose returns at once. The first call marks the rows disposed, drops the
        ' collection, and then disposes the base table.
        If IsDisposed = False Then
            fRows.SetDisposed()
        Else
            Exit Sub
        End If

        fRows = Nothing
        MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' The base table is disposed before the row collection, and the collection reference is then
    ''' dropped.
    ''' </summary>
    Friend Overrides Sub DisposeAll()
        MyBase.DisposeAll()
        fRows.DisposeAll()
        fRows = Nothing
    End Sub

End Class
End Namespace
