Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues

Namespace DataModelView

    ''' <summary>
    ''' The base index holds raw Boolean keys. Each method here wraps them as BooleanValue objects
    ''' on the way out and unwraps incoming BooleanValue objects.
    ''' </summary>
    Public NotInheritable Class ColumnViewBooleanIndex
        Inherits ColumnViewIndex(Of Boolean)

        Friend Sub New(parent As ColumnViewBooleanIndex, rows As RowViewCollection)
            MyBase.New(parent, rows)
        End Sub

        Public Overrides Function GetInScopeCellValues() As ObjectModel.ReadOnlyCollection(Of DataModel.CellValueBase)

            ' Make sure the index has the in-scope values resolved.
            LoadIfNeeded()

            ' The in-scope collection as cell values.
            Dim resolved As New List(Of DataModel.CellValueBase)
            Dim value As BooleanValue

            ' Convert each item to a cell value object, and add it to the collection.
            For Each item In InScopeIndex.Values
                ' A new BooleanValue is made for each key on every call, so results from separate
                ' calls are distinct objects.
                value = New BooleanValue(item)
                resolved.Add(value)
            Next

            ' The wrapped list is local to this call, so the returned collection does not track
            ' later changes to the index.
            Return resolved.AsReadOnly

        End Function

        Public Overrides Function GetInScopeRowsForCellValue(item As DataModel.CellValueBase) As RowViewCollection

            ' On this index type, the appropriate parameter is a BooleanValue object.
            ' Handle the case where the object isn't a BooleanValue object.
            LoadIfNeeded()

            ' The test is False for Nothing as well as for other value types, so both yield an
            ' empty collection rather than an exception.
            If Not TypeOf item Is BooleanValue Then
                Return New RowViewCollection
            End If

            Return GetInScopeRowsForValue(CType(item, BooleanValue).Value)

        End Function

        Public Overrides Function GetFilteredInCellValues() As ObjectModel.ReadOnlyCollection(Of DataModel.CellValueBase)

            ' Make sure the index has the filtered-in values resolved.
            ResolveFilteredInIfNeeded()

            ' The filtered-in collection as cell values.
            Dim resolved As New List(Of DataModel.CellValueBase)
            Dim value As BooleanValue

            ' Convert each item to a cell value object, and add it to the collection.
            For Each item In FilteredInIndex.Values
                value = New BooleanValue(item)
                resolved.Add(value)
            Next

            Return resolved.AsReadOnly

        End Function

        Public Overrides Function GetFilteredInRowsForCellValue(item As DataModel.CellValueBase) As RowViewCollection

            ResolveFilteredInIfNeeded()

            ' On this index type, the appropriate parameter is a BooleanValue object.
            ' Handle the case where the object isn't a BooleanValue object.
            If Not TypeOf item Is BooleanValue Then
                ' A new empty collection on each mismatch, not shared with the index.
                Return New RowViewCollection
            End If

            Return GetFilteredInRowsForValue(CType(item, BooleanValue).Value)

        End Function

    End Class

End Namespace
