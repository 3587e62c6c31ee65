' Exposes a column's Double index as generic cell values and row sets, in the same shape as the
' Boolean index. Available Doubles from the in-scope or filtered-in value set are each wrapped in
' a new DoubleValue for listing. Row lookups unwrap a DoubleValue back to its Double and pass it
' to the base class's typed lookup. Each public function first runs LoadIfNeeded or
' ResolveFilteredInIfNeeded before it touches the values. Any item that isn't a DoubleValue gives
' an empty row collection.
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace DataModelView

    Public NotInheritable Class ColumnViewDoubleIndex
        Inherits ColumnViewIndex(Of Double)

#Region "Methods"

        ''' <summary>
        ''' Creates a child index over the given rows, with a parent of the same Double index type;
        ''' both arguments are passed unchanged to the base constructor.
        ''' </summary>
        Friend Sub New(ByVal parent As ColumnViewDoubleIndex, ByVal rows As RowViewCollection)
            MyBase.New(parent, rows)
        End Sub

        ''' <summary>
        ''' The main index of a column view.
        ''' </summary>
        Friend Sub New(parent As ColumnView)
            MyBase.New(parent)
        End Sub

        ''' <summary>
        ''' Builds a new list on every call, one DoubleValue per available value, in the order
        ''' GetAvailableValues yields them.
        ''' </summary>
        Public Overrides Function GetInScopeCellValues() As ReadOnlyCollection(Of CellValueBase)
            Me.LoadIfNeeded()

            Dim result As New List(Of CellValueBase)
            Dim cellValue As CellValues.DoubleValue
            For Each value As Double In Me.InScopeValues.GetAvailableValues()
                cellValue = New CellValues.DoubleValue(value)
                result.Add(cellValue)
            Next

            Return result.AsReadOnly()
        End Function

        Public Overrides Function GetInScopeRowsForCellValue(ByVal item As CellValueBase) As RowViewCollection
            Me.LoadIfNeeded()
            ' The type test is False for Nothing and for other cell value types, such as a
            ' BooleanValue, so those return a new empty RowViewCollection instead of failing the
            ' cast.
            If TypeOf item Is CellValues.DoubleValue Then
                Return Me.GetInScopeRowsForValue(CType(item, CellValues.DoubleValue).Value)
            Else
                Return New RowViewCollection
            End If
        End Function

        ''' <summary>
        ''' Same pattern as GetInScopeCellValues, but it reads FilteredInValues once the filtered-in
        ''' state has been resolved.
        ''' </summary>
        Public Overrides Function GetFilteredInCellValues() As ReadOnlyCollection(Of CellValueBase)
            Me.ResolveFilteredInIfNeeded()

            Dim result As New List(Of CellValueBase)
            Dim cellValue As CellValues.DoubleValue
            For Each value As Double In Me.FilteredInValues.GetAvailableValues()
                cellValue = New CellValues.DoubleValue(value)
                result.Add(cellValue)
            Next

            Return result.AsReadOnly()
        End Function

        Public Overrides Function GetFilteredInRowsForCellValue(ByVal item As CellValueBase) As RowViewCollection
            'NB. Returned "filteredIn" rows cannot be output rows (as
            'we lack a selector.
            Me.ResolveFilteredInIfNeeded()
            ' The lookup key is the raw Double taken from the DoubleValue; non-Double items return
            ' an empty collection.
            If TypeOf item Is CellValues.DoubleValue Then
                Return Me.GetFilteredInRowsForValue(CType(item, CellValues.DoubleValue).Value)
            Else
                Return New RowViewCollection
            End If
        End Function

#End Region

    End Class
End Namespace
