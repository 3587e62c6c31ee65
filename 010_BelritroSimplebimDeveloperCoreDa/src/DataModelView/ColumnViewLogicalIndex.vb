Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Namespace DataModelView
''' <summary>
''' Contains view of the distinct logical values of the column. The view respects filtering and axis orientation.
''' Is always on the first level of the column head.
''' </summary>
Public NotInheritable Class ColumnViewLogicalIndex
    Inherits ColumnViewIndex(Of LogicalType)

    Friend Sub New(parent As ColumnViewLogicalIndex, rows As RowViewCollection)

        MyBase.New(parent, rows)
    End Sub

    ''' <summary>
    ''' The main index of a column view.
    ''' </summary>
    Friend Sub New(parent As ColumnView)
        MyBase.New(parent)
    End Sub
    ''' <summary>
    ''' Gets the in scope cell values.
    ''' </summary>
    Public Overrides Function GetInScopeCellValues() As System.Collections.ObjectModel.ReadOnlyCollection(Of DataModel.CellValueBase)

        ' Build the distribution first if it has not been loaded.
        LoadIfNeeded()
        Dim values As List(Of DataModel.CellValueBase) = New List(Of DataModel.CellValueBase)
        ' Every distinct LogicalType is wrapped in a new LogicalValue, so no instance is shared
        ' between calls.
        For Each e As LogicalType In Me.InScopeValues.GetAvailableValues()
            Dim rm As New LogicalValue(e)
            values.Add(rm)
        Next

        ' A fresh list backs each result, so later calls do not alter a collection already handed
        ' out.
        Return values.AsReadOnly
    End Function

    ''' <summary>
    ''' Gets in scope rows for specified value.
    ''' </summary>
    Public Overrides Function GetInScopeRowsForCellValue(item As DataModel.CellValueBase) As RowViewCollection

        LoadIfNeeded()
        ' A non-logical item or Nothing matches no rows, and an empty collection is returned
        ' instead of throwing.
        If TypeOf item Is LogicalValue Then
            Return Me.GetInScopeRowsForValue(CType(item, LogicalValue).Value)
        End If
        Return New RowViewCollection
    End Function


    ''' <summary>
    ''' Gets the filtered in values. If filtering is disabled, returns the same value as the ColumnIndex.GetInScopeCellValues() .
    ''' </summary>
    Public Overrides Function GetFilteredInCellValues() As System.Collections.ObjectModel.ReadOnlyCollection(Of DataModel.CellValueBase)

        ' Resolve the filter first, since the filtered-in distribution depends on it.
        ResolveFilteredInIfNeeded()
        Dim values As List(Of DataModel.CellValueBase) = New List(Of DataModel.CellValueBase)
        For Each e As LogicalType In Me.FilteredInValues.GetAvailableValues()
            Dim rm As New LogicalValue(e)
            values.Add(rm)
        Next

        Return values.AsReadOnly()
    End Function


    ''' <summary>
    ''' Gets filtered in rows for the specified value.
    ''' </summary>
    Public Overrides Function GetFilteredInRowsForCellValue(item As DataModel.CellValueBase) As RowViewCollection

        ResolveFilteredInIfNeeded()
        ' A mismatched type returns an empty collection, never the rows for another value.
        If TypeOf item Is LogicalValue Then
            Return Me.GetFilteredInRowsForValue(CType(item, LogicalValue).Value)
        End If
        Return New RowViewCollection
    End Function

End Class
End Namespace
