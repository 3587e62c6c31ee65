Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues

Namespace DataModelView
''' <summary>
''' Contains view of the distinct integer values of the column. The view respects filtering and axis orientation.
''' Is always on the first level of the column head.
''' </summary>
Public NotInheritable Class ColumnViewIntegerIndex
    Inherits ColumnViewIndex(Of Integer)

    Friend Sub New(parent As ColumnViewIntegerIndex, rows As RowViewCollection)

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

        ' Load the distribution before reading it, because it may not be built yet.
        LoadIfNeeded()
        Dim values As List(Of DataModel.CellValueBase) = New List(Of DataModel.CellValueBase)
        ' Each distinct value gets a new IntegerValue wrapper, so callers never share cell value
        ' instances with the index.
        For Each e As Integer In Me.InScopeValues.GetAvailableValues()
            Dim rm As New IntegerValue(e)
            values.Add(rm)
        Next

        ' The list is built fresh on every call, so the returned collection is a snapshot of the
        ' distinct values.
        Return values.AsReadOnly
    End Function

    ''' <summary>
    ''' Gets in scope rows for specified value.
    ''' </summary>
    Public Overrides Function GetInScopeRowsForCellValue(item As DataModel.CellValueBase) As RowViewCollection
        LoadIfNeeded()
        ' Any other cell value type, including Nothing, gives an empty collection rather than an
        ' exception.
        If TypeOf item Is IntegerValue Then
            Return Me.GetInScopeRowsForValue(CType(item, IntegerValue).Value)
        End If
        Return New RowViewCollection
    End Function

    ''' <summary>
    ''' Gets the filtered in values. If filtering is disabled, returns the same value as the ColumnIndex.GetInScopeCellValues() .
    ''' </summary>
    Public Overrides Function GetFilteredInCellValues() As System.Collections.ObjectModel.ReadOnlyCollection(Of DataModel.CellValueBase)

        ' Filtering must be resolved before FilteredInValues is read.
        ResolveFilteredInIfNeeded()
        Dim values As List(Of DataModel.CellValueBase) = New List(Of DataModel.CellValueBase)
        For Each e As Integer In Me.FilteredInValues.GetAvailableValues()
            Dim rm As New IntegerValue(e)
            values.Add(rm)
        Next

        Return values.AsReadOnly()
    End Function

    ''' <summary>
    ''' Gets filtered in rows for the specified value.
    ''' </summary>
    Public Overrides Function GetFilteredInRowsForCellValue(item As DataModel.CellValueBase) As RowViewCollection
        ResolveFilteredInIfNeeded()
        ' A value of another type matches no filtered-in rows, so an empty collection is returned.
        If TypeOf item Is IntegerValue Then
            Return Me.GetFilteredInRowsForValue(CType(item, IntegerValue).Value)
        End If
        Return New RowViewCollection
    End Function
End Class
End Namespace
