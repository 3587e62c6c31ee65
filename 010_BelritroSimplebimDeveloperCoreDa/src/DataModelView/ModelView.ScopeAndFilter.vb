Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.simplebim.Developer.Core.Math

Namespace DataModelView

    Partial Public MustInherit Class ModelView
        Implements IWithAppearance3D

#Region "    MEMBERS AND PROPERTIES"


        ''' <summary>
        ''' InScopeGroups are the groups referred to by at least one ColumnView in At least one TableView that is itself InScope
        ''' </summary>
        Public ReadOnly Property InScopeGroups As ModelViewInScopeGroupCollection
            Get
                CheckDisposed()
                Return _inScopeGroups
            End Get
        End Property

        Public ReadOnly Property FilteredInGroups As ModelViewFilteredInGroupCollection
            Get
                CheckDisposed()
                Return _filteredInGroups
            End Get
        End Property

#End Region

#Region "    SUBROUTINES"



        ''' <summary>
        ''' Removes a classification of a ClassificationBase from a collection of rows. 
        ''' </summary>
        ''' <param name="classification">ClassificationBase</param>
        ''' <param name="rows">Collection of rows</param>
        Public Function RemoveRowClassifications(ByVal classification As ClassificationBase, rows As RowViewCollection) As Boolean

            Call CheckDisposed()

            ' Returns True only if at least one row was removed. An empty rows collection always
            ' gives False.
            Dim removedRows As RowViewCollection = RemoveRowClassifications_Internal(classification, rows)
            Return removedRows.Count > 0

        End Function

#End Region

#Region "    FUNCTIONS"


        ''' <summary>
        ''' Returns a collection of rows that are in scope, from a collection of rows.
        ''' </summary>
        ''' <param name="rows">Collection of rows</param>
        ''' <returns>Collection of rows</returns>
        Public Function GetInScopeRowCollection(rows As IEnumerable(Of Row)) As RowViewCollection

            ' The same variable is reused for every item. TryGetInScopeRow overwrites it on each
            ' call, so a failed lookup leaves no stale row behind.
            Dim foundRow As RowView = Nothing

            Call CheckDisposed()

            Dim result As New RowViewCollection

            ' Rows with no in-scope view are skipped without error, so the result can be shorter
            ' than the input.
            For Each modelRow As Row In rows
                If TryGetInScopeRow(modelRow.Reference, foundRow) Then
                    result.Add(foundRow)
                End If
            Next

            Return result

        End Function

        ''' <summary>
        ''' Returns a collection of rows that are in scope for 1 or more references.
        ''' </summary>
        ''' <param name="references">Collection of references</param>
        ''' <returns>Collection of rows</returns>
        Public Function GetInScopeRowCollection(references As IEnumerable(Of ReferenceValue)) As RowViewCollection

            Dim foundRow As RowView = Nothing

            Call CheckDisposed()

            Dim result As New RowViewCollection

            For Each reference As ReferenceValue In references
                If TryGetInScopeRow(reference, foundRow) Then
                    result.Add(foundRow)
                End If
            Next

            Return result

        End Function

        ''' <summary>
        ''' Returns a collection of rows that are both in scope and filtered in for a given Group.
        ''' </summary>
        ''' <param name="references">Collection of references</param>
        ''' <returns>Collection of rows</returns>
        Public Function GetFilteredInRowCollection(references As ReferenceValueList) As RowViewCollection

            Dim foundRow As RowView = Nothing

            Call CheckDisposed()

            Dim result As New RowViewCollection

            For Each reference As ReferenceValue In references
                If TryGetFilteredInRow(reference, foundRow) Then
                    result.Add(foundRow)
                End If
            Next

            Return result

        End Function

        ''' <summary>
        ''' Returns a collection of rows that are both in scope and filtered in for a given Group, from a collection of rows.
        ''' </summary>
        ''' <param name="rows">Collection of rows</param>
        ''' <returns>Collection of rows</returns>
        Public Function GetFilteredInRowCollection(rows As IEnumerable(Of Row)) As RowViewCollection

            Dim foundRow As RowView = Nothing

            Call CheckDisposed()

            Dim result As New RowViewCollection

            For Each modelRow As Row In rows
                If TryGetFilteredInRow(modelRow.Reference, foundRow) Then
                    result.Add(foundRow)
                End If
            Next

            Return result

        End Function

        ''' <param name="rowViews">The rowViews</param>
        ''' <returns>RowViewCollection</returns>
        Public Function GetFilteredInRowCollection(rowViews As IEnumerable(Of RowView)) As RowViewCollection

            Call CheckDisposed()

            Dim result As New RowViewCollection

            ' These are already views, so only the table's own filter test is applied. The scope
            ' lookup used by the Row and reference overloads is not repeated here.
            For Each view As RowView In rowViews
                If view.Table.IsRowFilteredIn(view) Then
                    Call result.Add(view)
                End If
            Next

            Return result

        End Function

        ''' <summary>
        ''' Filters references to get the valid references, i.e. that are in scope and filtered in for a given Group.
        ''' </summary>
        ''' <param name="item">ReferenceValueList</param>
        ''' <returns>ReferenceValueList</returns>
        Public Function FilterReferences(item As ReferenceValueList) As ReferenceValueList

            Call CheckDisposed()

            Dim result As New ReferenceValueList

            For Each reference As ReferenceValue In item
                If ReferenceIsValid(reference) Then Call result.Add(reference)
            Next

            Return result

        End Function

        ''' <summary>
        ''' Checks if a reference is valid, ie, is in scope and filtered in for a given Group.
        ''' </summary>
        ''' <param name="item">ReferenceValue</param>
        ''' <returns>True or False</returns>
        Public Function ReferenceIsValid(item As ReferenceValue) As Boolean

            ' The disposal check happens inside TryGetFilteredInRow.
            Dim foundRow As RowView = Nothing
            Return TryGetFilteredInRow(item, foundRow)

        End Function

        ''' <summary>
        ''' Tries to get an in scope RowView relative to a Reference.
        ''' </summary>
        ''' <param name="reference">ReferenceValue</param>
        ''' <param name="row">The row</param>
        ''' <returns>True or False</returns>
        Public Function TryGetInScopeRow(reference As ReferenceValue, ByRef row As RowView) As Boolean

            Dim modelRow As Row
            Dim inScopeTable As TableView = Nothing

            Call CheckDisposed()

            ' Nothing here means the reference has no row in the model.
            modelRow = Nothing
            reference.TryGetRow(Me.Model, modelRow)

            If modelRow Is Nothing Then
                row = Nothing
                Return False
            Else
                ' A row counts as in scope only when its table is found in _inScopeTables. A model
                ' row whose table is absent returns False, even though the row itself exists.
                If _inScopeTables.TryGetTable(modelRow.Table, inScopeTable) Then
                    inScopeTable.InScopeRows.TryGetRow(modelRow, row)
                    ' Even with the table in scope, the table's view may not hold this row. In
                    ' that case row is Nothing and the result is False, so True always comes with
                    ' a non-Nothing row.
                    Return row IsNot Nothing
                Else
                    row = Nothing
                    Return False
                End If
            End If

        End Function

        ''' <summary>
        ''' Tries to get a filtered in RowView relative to a Reference.
        ''' </summary>
        ''' <param name="reference">ReferenceValue</param>
        ''' <param name="row">The row</param>
        ''' <returns>True, if there is a filtered in RowView relative to the Reference, False if not</returns>
        Public Function TryGetFilteredInRow(reference As ReferenceValue, ByRef row As RowView) As Boolean

            Dim result As Boolean

            Call CheckDisposed()

            ' Filtered in is a narrower test than in scope: a reference that is not in scope is
            ' never filtered in. When False is returned, row is always Nothing, so callers never
            ' get a row that failed the filter.
            If TryGetInScopeRow(reference, row) Then
                result = row.Table.IsRowFilteredIn(row)
                If Not result Then row = Nothing
            Else
                row = Nothing
                result = False
            End If

            Return result

        End Function

        ''' <summary>
        ''' Checks if Group filter is valid for a Row.
        ''' </summary>
        ''' <param name="item">Row</param>
        ''' <returns>True or False</returns>
        Public ReadOnly Property RowIsFilteredIn(item As Row) As Boolean
            Get
                Call CheckDisposed()
                Dim foundRow As RowView = Nothing
                Return TryGetFilteredInRow(item.Reference, foundRow)
            End Get
        End Property

        ''' <summary>
        ''' Checks if Group filter is valid for a RowView.
        ''' </summary>
        ''' <param name="item">RowView</param>
        ''' <returns>True or False</returns>
        Public ReadOnly Property RowIsFilteredIn(item As RowView) As Boolean
            Get
                Call CheckDisposed()
                ' Unlike the Row overload, this skips the scope lookup and asks the row's table
                ' directly.
                Return item.Table.IsRowFilteredIn(item)
            End Get
        End Property

        Public Function TryGetInScopeColumn(key As ColumnKey, ByRef column As ColumnView) As Boolean

            Dim modelColumn As ColumnBase
            Dim inScopeTable As TableView = Nothing

            Call CheckDisposed()

            ' Must be initialised because it is passed ByRef to TryGetColumn.
            modelColumn = Nothing

            ' A column is in scope only if it exists in the model, its table is in _inScopeTables,
            ' and that table's column views also contain the key. A failure at any of these steps
            ' leaves column as Nothing.
            If Me.Model.Tables.TryGetColumn(key, modelColumn) Then
                If _inScopeTables.TryGetTable(modelColumn.Table, inScopeTable) Then
                    Return inScopeTable.InScopeColumns.TryGetColumn(key, column)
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
        ''' Tries to get a filtered in ColumnView relative to a ColumnKey.
        ''' </summary>
        ''' <param name="key">ColumnKey </param>
        ''' <param name="column">The ColumnView</param>
        ''' <returns>True, if there is a filtered in ColumnView relative to the ColumnKey, False if not</returns>
        Public Function TryGetFilteredInColumn(key As ColumnKey, ByRef column As ColumnView) As Boolean

            Call CheckDisposed()

            If TryGetInScopeColumn(key, column) Then
                ' The filter test is applied only to columns that already passed the scope test.
                If column.Table.IsColumnFilteredIn(column) Then
                    Return True
                Else
                    column = Nothing
                    Return False
                End If
            Else
                column = Nothing
                Return False
            End If

        End Function


        Public Function GroupIsFilteredIn(key As GroupKey) As Boolean

            Call CheckDisposed()
            Return FilteredInGroups.Contains(key)

        End Function

#End Region

#Region "    INTERFACE"

        Public ReadOnly Property HasAppearance3DParent As Boolean Implements IWithAppearance3D.HasAppearance3DParent
            Get
                Call CheckDisposed()
                ' A model view always reports a parent. Appearance lookups are handed on to the
                ' object returned by Appearance3DParent.
                Return True
            End Get
        End Property

        Public ReadOnly Property Appearance3DParent As IWithAppearance3D Implements IWithAppearance3D.Appearance3DParent
            Get
                Call CheckDisposed()
                ' This is the same object whose column lookup TryGetInScopeColumn uses.
                Return Me.Model
            End Get
        End Property

        Public ReadOnly Property HasAppearance3DOverride As Boolean Implements IWithAppearance3D.HasAppearance3DOverride
            Get
                Call CheckDisposed()
                ' True exactly when Appearance3DOverride returns a non-Nothing value.
                Return _appearance3DOverride IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property Appearance3DOverride As Appearance3D Implements IWithAppearance3D.Appearance3DOverride
            Get
                Call CheckDisposed()
                Return _appearance3DOverride
            End Get
        End Property

#End Region


    End Class

End Namespace
