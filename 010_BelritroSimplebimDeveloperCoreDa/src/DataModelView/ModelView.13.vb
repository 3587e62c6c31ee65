Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace DataModelView
    Partial Public MustInherit Class ModelView
        Implements IDisposable, IWithAppearance3D, IWithAppearance2D, IComparable(Of ModelView)

        Private _InScopeGroups As ModelViewInScopeGroupCollection
        Private _Appearance3DOverride As Appearance3D

#Region "Rows"

        ''' <summary>
        ''' References to tables or rows out of scope are skipped silently. rv is reused across
        ''' iterations but is added only after a True result, so a stale value is never added.
        ''' </summary>
        Public Function GetInScopeRowCollection(references As IEnumerable(Of ReferenceValue)) As RowViewCollection
            Dim rows As RowViewCollection
            Dim rv As RowView = Nothing
            CheckDisposed()
            rows = New RowViewCollection()
            For Each reference As ReferenceValue In references
                If TryGetInScopeRowCore(reference.TableKeyValue, reference.RowKeyValue, rv) Then
                    rows.Add(rv)
                End If
            Next
            Return rows
        End Function

        Public Function GetFilteredInRowCollection(references As ReferenceValueList) As RowViewCollection
            Dim rows As RowViewCollection
            Dim rv As RowView = Nothing
            CheckDisposed()
            rows = New RowViewCollection()
            For Each reference As ReferenceValue In references
                If TryGetFilteredInRowCore(reference.TableKeyValue, reference.RowKeyValue, rv) Then
                    rows.Add(rv)
                End If
            Next
            Return rows
        End Function

        ''' <summary>
        ''' Rows out of scope or filtered out are skipped, so the result may be shorter than the
        ''' input.
        ''' </summary>
        Public Function GetFilteredInRowCollection(rows As IEnumerable(Of Row)) As RowViewCollection
            Dim result As RowViewCollection
            Dim rv As RowView = Nothing
            CheckDisposed()
            result = New RowViewCollection()
            For Each modelRow As Row In rows
                If TryGetFilteredInRowCore(modelRow.TableKeyValue, modelRow.KeyValue, rv) Then
                    result.Add(rv)
                End If
            Next
            Return result
        End Function

        ''' <summary>
        ''' Uses each row view's own flag without looking it up in this view's tables.
        ''' </summary>
        Public Function GetFilteredInRowCollection(rowViews As IEnumerable(Of RowView)) As RowViewCollection
            CheckDisposed()
            Dim result As New RowViewCollection()
            For Each rv As RowView In rowViews
                If rv.IsFilteredIn Then
                    result.Add(rv)
                End If
            Next
            Return result
        End Function

        ''' <summary>
        ''' Keeps input order and duplicates, and drops every reference whose row is not filtered
        ''' in.
        ''' </summary>
        Public Function FilterReferences(item As ReferenceValueList) As ReferenceValueList
            CheckDisposed()
            Dim result As New ReferenceValueList()
            For Each reference As ReferenceValue In item
                If ReferenceIsValid(reference) Then
                    result.Add(reference)
                End If
            Next
            Return result
        End Function

        ''' <summary>
        ''' Valid means filtered in, not merely in scope.
        ''' </summary>
        Public Function ReferenceIsValid(item As ReferenceValue) As Boolean
            Dim row As RowView = Nothing
            Return TryGetFilteredInRow(item, row)
        End Function

        Public Function TryGetInScopeRow(reference As ReferenceValue, ByRef row As RowView) As Boolean
            CheckDisposed()
            Return TryGetInScopeRowCore(reference.TableKeyValue, reference.RowKeyValue, row)
        End Function

        Public Function TryGetInScopeRow(modelRow As Row, ByRef row As RowView) As Boolean
            CheckDisposed()
            Return TryGetInScopeRowCore(modelRow.TableKeyValue, modelRow.KeyValue, row)
        End Function

        ''' <summary>
        ''' An in-scope table returns Nothing for a row key outside its scope, so a missing table
        ''' and a missing row both give False. On False, row is not assigned and keeps its previous
        ''' value.
        ''' </summary>
        Friend Function TryGetInScopeRowCore(tableKey As Integer, rowKey As Integer, ByRef row As RowView) As Boolean
            Dim tv As TableView = Nothing
            Dim rv As RowView = Nothing
            If _InScopeTables.TryGetTable(tableKey, tv) Then
                rv = CType(tv.InscopeRows(rowKey), RowView)
                If rv IsNot Nothing Then
                    row = rv
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End Function

        Public Function TryGetFilteredInRow(modelRow As Row, ByRef row As RowView) As Boolean
            CheckDisposed()
            Return TryGetFilteredInRowCore(modelRow.TableKeyValue, modelRow.KeyValue, row)
        End Function

        Public Function TryGetFilteredInRow(reference As ReferenceValue, ByRef row As RowView) As Boolean
            CheckDisposed()
            Return TryGetFilteredInRowCore(reference.TableKeyValue, reference.RowKeyValue, row)
        End Function

        ''' <summary>
        ''' A row is filtered in only if it is first in scope, so the filtered-in rows are always a
        ''' subset of the in-scope rows. On False, row is left as the caller passed it.
        ''' </summary>
        Friend Function TryGetFilteredInRowCore(tableKey As Integer, rowKey As Integer, ByRef row As RowView) As Boolean
            Dim rv As RowView = Nothing
            If TryGetInScopeRowCore(tableKey, rowKey, rv) Then
                If rv.IsFilteredIn Then
                    row = rv
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End Function

        Public ReadOnly Property RowIsFilteredIn(item As Row) As Boolean
            Get
                CheckDisposed()
                Dim row As RowView = Nothing
                Return TryGetFilteredInRow(item, row)
            End Get
        End Property

        Public ReadOnly Property RowIsFilteredIn(item As RowView) As Boolean
            Get
                CheckDisposed()
                Return item.IsFilteredIn
            End Get
        End Property

#End Region

#Region "Tables and columns"

        ''' <summary>
        ''' Disposes the column views of every in-scope table. It does nothing once this view is
        ''' disposed, and it skips tables and columns that are already disposed.
        ''' </summary>
        Private Sub UpdateInScopeTables()
            Dim disposed = IsDisposed
            If Not disposed Then
                For Each tv In InScopeTables
                    If Not tv.IsDisposed Then
                        For Each cv In tv.InscopeColumns
                            If Not cv.IsDisposed Then
                                cv.Dispose()
                            End If
                        Next
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' The model's column list gives the owning table. An unknown key or an out-of-scope table
        ''' returns False with column set to Nothing.
        ''' </summary>
        Public Function TryGetInScopeColumn(key As ColumnKey, ByRef column As ColumnView) As Boolean
            Dim tv As TableView = Nothing
            CheckDisposed()
            Dim modelColumn As ColumnBase = Nothing
            If Model.Tables.TryGetColumn(key, modelColumn) Then
                If _InScopeTables.TryGetTable(modelColumn.TableKeyValue, tv) Then
                    Return tv.InscopeColumns.TryGetColumn(key, column)
                Else
                    column = Nothing
                    Return False
                End If
            Else
                column = Nothing
                Return False
            End If
        End Function

        ''' <summary>
        ''' column is cleared on failure, so an in-scope column that is filtered out is never
        ''' returned.
        ''' </summary>
        Public Function TryGetFilteredInColumn(key As ColumnKey, ByRef column As ColumnView) As Boolean
            CheckDisposed()
            If TryGetInScopeColumn(key, column) AndAlso column.TableView.ColumnIsFilteredIn(column) Then
                Return True
            Else
                column = Nothing
                Return False
            End If
        End Function

#End Region

#Region "Groups"

        Public ReadOnly Property InScopeGroups As ModelViewInScopeGroupCollection
            Get
                CheckDisposed()
                Return _InScopeGroups
            End Get
        End Property

        Public ReadOnly Property FilteredInGroups As ModelViewFilteredInGroupCollection
            Get
                CheckDisposed()
                Return _FilteredInGroups
            End Get
        End Property

        ''' <summary>
        ''' Group keys outside the scope are never in the filtered-in set, so they give False.
        ''' </summary>
        Public Function GroupIsFilteredIn(key As GroupKey) As Boolean
            CheckDisposed()
            Return FilteredInGroups.Contains(key)
        End Function

#End Region

        ''' <summary>
        ''' A view always has the model as its parent for 3D appearance.
        ''' </summary>
        Public ReadOnly Property HasAppearance3DParent As Boolean Implements IWithAppearance3D.HasAppearance3DParent
            Get
                CheckDisposed()
                Return True
            End Get
        End Property

        Public ReadOnly Property Appearance3DParent As IWithAppearance3D Implements IWithAppearance3D.Appearance3DParent
            Get
                CheckDisposed()
                Return Model
            End Get
        End Property

        Public ReadOnly Property HasAppearance3DOverride As Boolean
            Get
                CheckDisposed()
                Return _Appearance3DOverride IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property Appearance3DOverride As Appearance3D
            Get
                CheckDisposed()
                Return _Appearance3DOverride
            End Get
        End Property

        ''' <summary>
        ''' Validation and the lookup run before the current override is removed, so a blank or
        ''' unknown key throws and leaves the existing override in place.
        ''' </summary>
        Public Sub SetAppearance3DOverride(key As String) Implements IWithAppearance3D.SetAppearance3DOverride
            CheckDisposed()
            If String.IsNullOrWhiteSpace(key) Then Throw New ArgumentException("The key cannot be null, empty or white space", "key")
            If Model.Appearances.Appearances3D.Contains(key) Then
                RemoveAppearance3DOverride()
                _Appearance3DOverride = CType(Model.Appearances.Appearances3D(key), Appearance3D)
            Else
                Throw New ArgumentException("The key " & key & " does not exist in this collection", "key")
            End If
        End Sub

        ''' <summary>
        ''' Clearing the override makes colour and transparency come from the model again.
        ''' </summary>
        Public Sub RemoveAppearance3DOverride() Implements IWithAppearance3D.RemoveAppearance3DOverride
            CheckDisposed()
            If _Appearance3DOverride IsNot Nothing Then
                _Appearance3DOverride = Nothing
            End If
        End Sub

        ''' <summary>
        ''' The override's colour wins. An override with no colour falls back to the model rather
        ''' than returning False, so an override may set only other properties.
        ''' </summary>
        Public Function TryGetAppearance3DColor(ByRef color As System.Drawing.Color) As Boolean Implements IWithAppearance3D.TryGetAppearance3DColor
            CheckDisposed()
            If TryGetOverrideColor(color) Then
                Return True
            Else
                Return Model.TryGetAppearance3DColor(color)
            End If
        End Function

        Friend Function TryGetOverrideColor(ByRef color As System.Drawing.Color) As Boolean
            CheckDisposed()
            If HasAppearance3DOverride Then
                If Appearance3DOverride.HasColor Then
                    color = Appearance3DOverride.Color
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Same precedence as colour: the override first, then the model.
        ''' </summary>
        Public Function TryGetAppearance3DTransparency(ByRef transparency As Transparency) As Boolean Implements IWithAppearance3D.TryGetAppearance3DTransparency
            CheckDisposed()
            If TryGetOverrideTransparency(transparency) Then
                Return True
            Else
                Return Model.TryGetAppearance3DTransparency(transparency)
            End If
        End Function

    End Class
End Namespace
