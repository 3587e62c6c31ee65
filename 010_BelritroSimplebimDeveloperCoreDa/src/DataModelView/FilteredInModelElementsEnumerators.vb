Namespace DataModelView

   Public Class TableViewRemovedEventArgs
      Inherits EventArgs

      Private _TableKey As Identification.TableKey
      Private _WasFilteredIn As Boolean

      ''' <summary>
      ''' Friend, so only this assembly creates these arguments; both values are fixed here and
      ''' cannot change afterwards.
      ''' </summary>
      Friend Sub New(tableKey As Identification.TableKey, wasFilteredIn As Boolean)
         Me._TableKey = tableKey
         Me._WasFilteredIn = wasFilteredIn
      End Sub

      Public ReadOnly Property TableKey As Identification.TableKey
         Get
            Return Me._TableKey
         End Get
      End Property

      ''' <summary>
      ''' Whether the filter kept the table at the moment it was removed.
      ''' </summary>
      Public ReadOnly Property WasFilteredIn As Boolean
         Get
            Return Me._WasFilteredIn
         End Get
      End Property

   End Class


   ''' <summary>
   ''' Enumerates all Columns in Table that are Filtered In
   ''' </summary>
   Public Class FilteredInColumnEnumerator : Implements IEnumerator(Of ColumnView)

      Private _Table As TableView
      Private _TableInScopeColumns As TableViewInscopeColumnCollection
      Private _Enumerator As IEnumerator(Of ColumnView)

      Friend Sub New(table As TableView)
         Me._Table = table
         ' The in-scope collection is read once here; Reset goes back to this same collection
         ' object.
         _TableInScopeColumns = table.InScopeColumns
         _Enumerator = _TableInScopeColumns.GetEnumerator
      End Sub

      Public ReadOnly Property Current As ColumnView Implements IEnumerator(Of ColumnView).Current
         Get
            Return Me._Enumerator.Current
         End Get
      End Property

      Private ReadOnly Property IEnumerator_Current As Object Implements IEnumerator.Current
         Get
            Return Me.Current
         End Get
      End Property

      ''' <summary>
      ''' Advances past items the filter rejects, so Current is only meaningful after this returns
      ''' True. Once the in-scope columns run out it returns False, including when the table has
      ''' none.
      ''' </summary>
      Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
         Do While Me._Enumerator.MoveNext
            ' Whether a column is filtered in is decided by the table, not by the column.
            If Me._Table.IsColumnFilteredIn(Me._Enumerator.Current) Then
               Return True
            End If
         Loop

         Return False
      End Function

      Public Sub Reset() Implements IEnumerator.Reset
         ' Restarts from a fresh enumerator over the collection captured in the constructor,
         ' instead of calling Reset on the old one.
         _Enumerator = _TableInScopeColumns.GetEnumerator
      End Sub


#Region "IDisposable Support"
      Private disposedValue As Boolean ' To detect redundant calls

      ' IDisposable
      Protected Overridable Sub Dispose(disposing As Boolean)
         If Not Me.disposedValue Then
            If disposing Then
               ' Once cleared, MoveNext and Reset can no longer be used on this instance.
               Me._TableInScopeColumns = Nothing
               Me._Table = Nothing
            End If
         End If
         Me.disposedValue = True
      End Sub

      ' This code added by Visual Basic to correctly implement the disposable pattern.
      Public Sub Dispose() Implements IDisposable.Dispose
         ' Do not change this code. Put cleanup code in Dispose(disposing As Boolean) above.
         Dispose(True)
         GC.SuppressFinalize(Me)
      End Sub
#End Region

   End Class


   ''' <summary>
   ''' Enumerates all Rows in Table that are Filtered In
   ''' </summary>
   Public Class FilteredInRowEnumerator : Implements IEnumerator(Of RowView)

      Private _Table As TableView
      Private _TableInScopeRows As TableViewInScopeRowCollection
      Private _Enumerator As IEnumerator(Of RowView)

      Friend Sub New(table As TableView)
         Me._Table = table
         _TableInScopeRows = table.InScopeRows
         _Enumerator = _TableInScopeRows.GetEnumerator
      End Sub

      Public ReadOnly Property Current As RowView Implements IEnumerator(Of RowView).Current
         Get
            Return Me._Enumerator.Current
         End Get
      End Property

      Private ReadOnly Property IEnumerator_Current As Object Implements IEnumerator.Current
         Get
            Return Me.Current
         End Get
      End Property

      Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
         ' Rows that are in scope but filtered out are skipped; False means no filtered-in row
         ' remains.
         Do While Me._Enumerator.MoveNext
            ' Unlike columns and tables, each row reports its own filter state.
            If Me._Enumerator.Current.IsFilteredIn Then
               Return True
            End If
         Loop

         Return False
      End Function

      Public Sub Reset() Implements IEnumerator.Reset
         ' Same restart rule as the column enumerator: a new enumerator over the captured row
         ' collection.
         _Enumerator = _TableInScopeRows.GetEnumerator
      End Sub

#Region "IDisposable Support"
      Private disposedValue As Boolean ' To detect redundant calls

      ' IDisposable
      Protected Overridable Sub Dispose(disposing As Boolean)
         If Not Me.disposedValue Then
            If disposing Then
               Me._TableInScopeRows = Nothing
               Me._Table = Nothing
            End If
         End If
         Me.disposedValue = True
      End Sub

      ' This code added by Visual Basic to correctly implement the disposable pattern.
      Public Sub Dispose() Implements IDisposable.Dispose
         ' Do not change this code. Put cleanup code in Dispose(disposing As Boolean) above.
         Dispose(True)
         GC.SuppressFinalize(Me)
      End Sub
#End Region

   End Class

   ''' <summary>
   ''' Enumerates all tables in the model that are filtered in 
   ''' </summary>
   Public Class FilteredInTableEnumerator : Implements IEnumerator(Of TableView)

      Private _Model As ModelView
      Private _ModelInScopeTables As ModelViewInscopeTableCollection
      Private _Enumerator As IEnumerator(Of TableView)

      Friend Sub New(model As ModelView)
         Me._Model = model
         _ModelInScopeTables = model.InScopeTables
         _Enumerator = _ModelInScopeTables.GetEnumerator
      End Sub

      Public ReadOnly Property Current As TableView Implements IEnumerator(Of TableView).Current
         Get
            Return Me._Enumerator.Current
         End Get
      End Property

      Private ReadOnly Property IEnumerator_Current As Object Implements IEnumerator.Current
         Get
            Return Me.Current
         End Get
      End Property

      Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
         Do While Me._Enumerator.MoveNext
            ' Table filtering is decided by the model that owns the tables.
            If Me._Model.IsTableFilteredIn(Me._Enumerator.Current) Then
               Return True
            End If
         Loop

         Return False
      End Function

      Public Sub Reset() Implements IEnumerator.Reset
         ' Restarts over the table collection captured in the constructor.
         _Enumerator = _ModelInScopeTables.GetEnumerator
      End Sub

#Region "IDisposable Support"
      Private disposedValue As Boolean ' To detect redundant calls

      ' IDisposable
      Protected Overridable Sub Dispose(disposing As Boolean)
         If Not Me.disposedValue Then
            If disposing Then
               Me._ModelInScopeTables = Nothing
               Me._Model = Nothing
            End If
         End If
         Me.disposedValue = True
      End Sub

      ' This code added by Visual Basic to correctly implement the disposable pattern.
      Public Sub Dispose() Implements IDisposable.Dispose
         ' Do not change this code. Put cleanup code in Dispose(disposing As Boolean) above.
         Dispose(True)
         GC.SuppressFinalize(Me)
      End Sub
#End Region

   End Class


   ''' <summary>
   ''' Enumerates all Groups in Model that are filtered In
   ''' </summary>
   Public Class FilteredInGroupEnumerator : Implements IEnumerator(Of RowViewGroup)

#Region "PROERTIES"

      Private _InScopeGroups As ModelViewInScopeGroupCollection
      Private _FilteredInGroups As HashSet(Of Integer)
      Private _Enumerator As IEnumerator(Of RowViewGroup)
#End Region

#Region "CONSTRUCTOR"

      ''' <summary>
      ''' The set of filtered-in group ids is kept by reference, not copied, so a change to it
      ''' between MoveNext calls changes which groups come back.
      ''' </summary>
      Friend Sub New(inScopeGroups As ModelViewInScopeGroupCollection, filteredInGroups As HashSet(Of Integer))
         Me._InScopeGroups = inScopeGroups
         Me._FilteredInGroups = filteredInGroups
         Me._Enumerator = _InScopeGroups.GetEnumerator
      End Sub
#End Region

#Region "METHODS"

      Public ReadOnly Property Current As RowViewGroup Implements IEnumerator(Of RowViewGroup).Current
         Get
            Return Me._Enumerator.Current
         End Get
      End Property

      Private ReadOnly Property IEnumerator_Current As Object Implements IEnumerator.Current
         Get
            Return Me.Current
         End Get
      End Property

      Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
         Do While Me._Enumerator.MoveNext
            ' A group counts as filtered in only if its GroupId is in the set; in-scope groups
            ' missing from it are skipped.
            If Me._FilteredInGroups.Contains(Me._Enumerator.Current.GroupId) Then
               Return True
            End If
         Loop

         Return False
      End Function

      Public Sub Reset() Implements IEnumerator.Reset
         ' Needs the in-scope collection, so Reset cannot be used after Dispose.
         _Enumerator = _InScopeGroups.GetEnumerator
      End Sub

#Region "IDisposable Support"
      Private disposedValue As Boolean ' To detect redundant calls

      ' IDisposable
      Protected Overridable Sub Dispose(disposing As Boolean)
         If Not Me.disposedValue Then
            If disposing Then
               Me._InScopeGroups = Nothing
               Me._FilteredInGroups = Nothing
               ' Unlike the other enumerators, this one also clears the inner enumerator, so
               ' Current fails after Dispose.
               Me._Enumerator = Nothing
            End If
         End If
         Me.disposedValue = True
      End Sub

      ' This code added by Visual Basic to correctly implement the disposable pattern.
      Public Sub Dispose() Implements IDisposable.Dispose
         ' Do not change this code. Put cleanup code in Dispose(disposing As Boolean) above.
         Dispose(True)
         GC.SuppressFinalize(Me)
      End Sub
#End Region


#End Region

   End Class

End Namespace
