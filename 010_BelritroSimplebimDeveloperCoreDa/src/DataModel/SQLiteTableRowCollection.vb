' Presents the rows of a SQLite-backed table as a row collection. Lookups, counts, enumeration and
' first-row access are all delegated to the owning SQLiteTable obtained through GetOwnerTable.
' Each add path funnels through SQLiteAdd, which builds a SQLiteRow and registers it with that
' table. The actor and source-row overloads then attach reference geometry keyed by the new row's
' key value. The class is compiled only when neither WINDOWS_UWP nor NET_CORE is "true".
Imports Belritro.simplebim.Developer.Core.DataCube.Collections
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace DataModel
#If WINDOWS_UWP = "true" Or NET_CORE = "true" Then
#Else
    Public NotInheritable Class SQLiteTableRowCollection
        Inherits DatabaseTableRowCollection

#Region " Initialization "
        Friend Sub New(ByVal table As SQLiteTable)
            MyBase.New(table)
        End Sub
#End Region

#Region " Methods "
        ''' <summary>
        ''' Sets rowDB and returns True only when the owner table returns a non-Nothing row; on a
        ''' miss rowDB is left untouched, which is why Item and Contains initialise it to Nothing
        ''' first.
        ''' </summary>
        Friend Function TryGetRow(ByVal rowKeyValue As Integer, ByRef rowDB As SQLiteRow) As Boolean
            Dim foundRow As SQLiteRow = CType(CType(Me.GetOwnerTable(), SQLiteTable).GetRow(rowKeyValue), SQLiteRow)
            If (Not (foundRow Is Nothing)) Then
                rowDB = foundRow
                Return True
            End If

            Return False
        End Function

        Private Function GetRows() As ChainedList(Of Row)
            ' Rebuilds the list by enumerating the owner table on every call, so callers get a new
            ' list each time.
            Return ChainedListFromIEnumerable(CType(Me.GetOwnerTable(), SQLiteTable))
        End Function

        Private Function GetRowCount() As Integer
            Return CType(Me.GetOwnerTable(), SQLiteTable).RowCount
        End Function

        Protected Overrides Function AddInternal() As Row
            ' Passes -1 with isNew True; AddNewRow passes the same key with isNew False, and that
            ' flag is the only difference between the two paths.
            Return Me.SQLiteAdd(-1, True)
        End Function

        Protected Overrides Function AddInternal(ByRef actorKey As ActorKey) As Row
            Dim rg As RowReferenceGeometry
            Dim row As Row = Me.AddInternal()
            ' Do ... Loop While False runs its body exactly once and only groups the steps.
            Do
                ' Get the reference geometry of the new row.
                rg = CType(Me.GetOwnerTable().AddReferenceGeometry(row.GetKeyValue()), RowReferenceGeometry)

                ' Ensure that the Actor key is stored in the reference geometry of the new row.
                rg.AddActor(actorKey)
            Loop While False
            Return row
        End Function

        Protected Overrides Function AddInternal(ByVal sourceRow As Row) As Row
            Dim rg As RowReferenceGeometry
            Dim row As Row = Me.AddInternal()
            Do
                ' A source row without reference geometry gives a new row with none, since
                ' geometry is added only inside this branch.
                If sourceRow.HasReferenceGeometry Then
                    ' Copy the reference geometry of <sourceRow> to the new row.
                    rg = CType(Me.GetOwnerTable().AddReferenceGeometry(row.GetKeyValue()), RowReferenceGeometry)
                    rg.Merge(CType(sourceRow.ReferenceGeometry, RowReferenceGeometry))
                End If
            Loop While False
            Return row
        End Function

        Protected Overrides Function AddInternal(ByVal keyValue As Integer) As Row
            ' Unlike the parameterless overload, the caller's key value is handed straight to the
            ' SQLiteRow constructor.
            Return Me.SQLiteAdd(keyValue, True)
        End Function

        Friend Function AddNewRow() As SQLiteRow
            Return Me.SQLiteAdd(-1, False)
        End Function

        ''' <summary>
        ''' All add overloads end here; AddRow registers the row with the owner table right after
        ''' construction, so later lookups through that table can find it.
        ''' </summary>
        Private Function SQLiteAdd(ByVal rowKeyValue As Integer, ByVal isNew As Boolean) As SQLiteRow
            ' Create a new SQLiteRow object.
            Dim row As New SQLiteRow(CType(Me.GetOwnerTable(), SQLiteTable), rowKeyValue, isNew)

            ' Make sure that the Table object is aware of the newly created
            ' Row object from the SQLite data.
            Me.GetOwnerTable().AddRow(row)
            Return row
        End Function

        ''' <summary>
        ''' Wraps the existing item in a new SQLiteRow bound to this table instead of adding item
        ''' itself; the disposed check comes before anything is created.
        ''' </summary>
        Friend Sub AttachRow(ByVal item As Row)
            Me.CheckDisposed()
            Dim row As New SQLiteRow(CType(Me.GetOwnerTable(), SQLiteTable), item)
            Me.GetOwnerTable().AddRow(row)
        End Sub
#End Region

#Region " IEnumerable(Of Row) Implementation "
        Public Overrides Function GetEnumerator1() As System.Collections.IEnumerator
            Return Me.GetEnumerator()
        End Function

        Public Overrides Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of Row)
            Return Me.GetRows.GetEnumerator()
        End Function
#End Region

#Region " Properties "
        Default Friend Overloads Overrides ReadOnly Property Item(ByVal rowKeyValue As Integer) As Row
            Get
                Dim row As SQLiteRow = Nothing
                If (Not Me.TryGetRow(rowKeyValue, row)) Then
                    Return Nothing
                End If
                Return row
            End Get
        End Property

        Default Public Overloads Overrides ReadOnly Property Item(ByVal key As RowKey) As Row
            Get
                ' Looks up by the key's integer Value, so a RowKey and its raw integer reach the
                ' same row.
                Return CType(Me.Item(key.Value), Row)
            End Get
        End Property

        Public Overrides Function First() As Row
            Return CType((CType(Me.GetOwnerTable(), SQLiteTable).First), Row)
        End Function

        Public Overrides ReadOnly Property Contains(ByVal key As RowKey) As Boolean
            Get
                Dim row As SQLiteRow = Nothing
                Return Me.TryGetRow(key.Value, row)
            End Get
        End Property

        Public Overrides ReadOnly Property AsReadOnly() As ChainedReadOnlyCollection(Of Row)
            Get
                ' The list is built once so that the count and first element handed to the
                ' read-only collection come from the same enumeration.
                Dim list As ChainedList(Of Row) = Me.GetRows()
                Return New ChainedReadOnlyCollection(Of Row)(list, list.Count, list.First)
            End Get
        End Property

        Public Overrides ReadOnly Property Count() As Integer
            Get
                ' Reads the table's RowCount directly instead of enumerating the rows.
                Return Me.GetRowCount()
            End Get
        End Property
#End Region
    End Class
#End If
End Namespace
