Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues

Namespace DataModelView
''' <summary>
''' Contains view of the distinct measure values of the column. The view respects filtering and axis orientation.
''' Is always on the first level of the column head.
''' </summary>
Public NotInheritable Class ColumnViewMeasureValueIndex
    Inherits ColumnViewIndex(Of Double)

    Friend Sub New(parent As ColumnViewMeasureValueIndex, rows As RowViewCollection)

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

        ' The distribution has to be loaded before its distinct values can be listed.
        LoadIfNeeded()
        Dim values As List(Of DataModel.CellValueBase) = New List(Of DataModel.CellValueBase)
        ' Each distinct Double becomes a new MeasureValue, giving callers their own instances.
        For Each e As Double In Me.InScopeValues.GetAvailableValues()
            Dim rm As New MeasureValue(e)
            values.Add(rm)
        Next

        Return values.AsReadOnly
    End Function

    ''' <summary>
    ''' Gets in scope rows for specified value.
    ''' </summary>
    Public Overrides Function GetInScopeRowsForCellValue(item As DataModel.CellValueBase) As RowViewCollection
        LoadIfNeeded()
        ' Only a MeasureValue can match, so any other type or Nothing falls through to an empty
        ' result.
        If TypeOf item Is MeasureValue Then
            Return Me.GetInScopeRowsForValue(CType(item, MeasureValue).Value)
        End If

        Return New RowViewCollection
    End Function

    ''' <summary>
    ''' Gets the filtered in values. If filtering is disabled, returns the same value as the ColumnIndex.GetInScopeCellValues() .
    ''' </summary>
    Public Overrides Function GetFilteredInCellValues() As System.Collections.ObjectModel.ReadOnlyCollection(Of DataModel.CellValueBase)

        ' The filter is resolved before the filtered-in distribution is read.
        ResolveFilteredInIfNeeded()
        Dim values As List(Of DataModel.CellValueBase) = New List(Of DataModel.CellValueBase)
        For Each e As Double In Me.FilteredInValues.GetAvailableValues()
            Dim rm As New MeasureValue(e)
            values.Add(rm)
        Next

        Return values.AsReadOnly()
    End Function


    ''' <summary>
    ''' Gets filtered-in rows for the value, or an empty collection when the item is not a
    ''' MeasureValue.
    ''' </summary>
    Public Overrides Function GetFilteredInRowsForCellValue(item As DataModel.CellValueBase) As RowViewCollection
        ResolveFilteredInIfNeeded()
        If TypeOf item Is MeasureValue Then
            Return Me.GetFilteredInRowsForValue(CType(item, MeasureValue).Value)
        End If
        Return New RowViewCollection
    End Function

End Class
End Namespace
