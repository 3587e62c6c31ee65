Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues

Namespace DataModelView

    ''' <summary>
    ''' The base index holds raw Double keys. Each method here wraps them as DoubleValue objects on
    ''' the way out and unwraps incoming DoubleValue objects.
    ''' </summary>
    Public NotInheritable Class ColumnViewDoubleIndex
        Inherits ColumnViewIndex(Of Double)

        Friend Sub New(parent As ColumnViewDoubleIndex, rows As RowViewCollection)
            MyBase.New(parent, rows)
        End Sub

        Public Overrides Function GetInScopeCellValues() As ObjectModel.ReadOnlyCollection(Of DataModel.CellValueBase)

            ' Make sure the index has the in-scope values resolved.
            LoadIfNeeded()

            ' The in-scope collection as cell values.
            Dim resolved As New List(Of DataModel.CellValueBase)
            Dim value As DoubleValue

            ' Convert each item to a cell value object, and add it to the collection.
            For Each item In InScopeIndex.Values
                ' A new DoubleValue is created for each key on every call, so repeated calls never
                ' return the same objects.
                value = New DoubleValue(item)
                resolved.Add(value)
            Next

            ' The list behind this wrapper exists only within this call, so the result is a
            ' snapshot of the in-scope values.
            Return resolved.AsReadOnly

        End Function

        Public Overrides Function GetInScopeRowsForCellValue(item As DataModel.CellValueBase) As RowViewCollection

            ' On this index type, the appropriate parameter is a DoubleValue object.
            ' Handle the case where the object isn't a DoubleValue object.
            LoadIfNeeded()

            ' The test is False for Nothing too, so a Nothing or non-double item gets an empty
            ' collection rather than an exception.
            If Not TypeOf item Is DoubleValue Then
                Return New RowViewCollection
            End If

            Return GetInScopeRowsForValue(CType(item, DoubleValue).Value)

        End Function

        Public Overrides Function GetFilteredInCellValues() As ObjectModel.ReadOnlyCollection(Of DataModel.CellValueBase)

            ' Make sure the index has the filtered-in values resolved.
            ResolveFilteredInIfNeeded()

            ' The filtered-in collection as cell values.
            Dim resolved As New List(Of DataModel.CellValueBase)
            Dim value As DoubleValue

            ' Convert each item to a cell value object, and add it to the collection.
            For Each item In FilteredInIndex.Values
                value = New DoubleValue(item)
                resolved.Add(value)
            Next

            Return resolved.AsReadOnly

        End Function

        Public Overrides Function GetFilteredInRowsForCellValue(item As DataModel.CellValueBase) As RowViewCollection

            ' The filtered-in state is resolved before the type check, so even a mismatched item
            ' triggers resolution.
            ResolveFilteredInIfNeeded()

            ' On this index type, the appropriate parameter is a DoubleValue object.
            ' Handle the case where the object isn't a DoubleValue object.
            If Not TypeOf item Is DoubleValue Then
                Return New RowViewCollection
            End If

            Return GetFilteredInRowsForValue(CType(item, DoubleValue).Value)

        End Function

    End Class

End Namespace
