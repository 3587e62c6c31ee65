' Exposes a column's Boolean index as generic cell values and row sets. The two value-listing
' functions wrap each available Boolean from the in-scope or filtered-in value set in a
' BooleanValue. The two row functions unwrap a BooleanValue back to its Boolean for the typed
' lookup in the base class. Every public function first calls its base-class step, LoadIfNeeded
' for in-scope data or ResolveFilteredInIfNeeded for filtered-in data, before it reads any values.
' A cell value of another type gives an empty row collection rather than an error.
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace DataModelView

    Public NotInheritable Class ColumnViewBooleanIndex
        Inherits ColumnViewIndex(Of Boolean)

#Region "Methods"

        ''' <summary>
        ''' Builds a child index over a given set of rows, with a parent of the same Boolean index
        ''' type; both arguments go straight to the base constructor.
        ''' </summary>
        Friend Sub New(ByVal parent As ColumnViewBooleanIndex, ByVal rows As RowViewCollection)
            MyBase.New(parent, rows)
        End Sub

        ''' <summary>
        ''' The main index of a column view.
        ''' </summary>
        Friend Sub New(parent As ColumnView)
            MyBase.New(parent)
        End Sub

        ''' <summary>
        ''' Each call fills a new list, so the read-only collection it returns is a separate list
        ''' from the index's own value set; its order follows GetAvailableValues.
        ''' </summary>
        Public Overrides Function GetInScopeCellValues() As ReadOnlyCollection(Of CellValueBase)
            Me.LoadIfNeeded()

            Dim result As New List(Of CellValueBase)
            Dim cellValue As CellValues.BooleanValue
            For Each value As Boolean In Me.InScopeValues.GetAvailableValues()
                cellValue = New CellValues.BooleanValue(value)
                result.Add(cellValue)
            Next

            Return result.AsReadOnly()
        End Function

        Public Overrides Function GetInScopeRowsForCellValue(ByVal item As CellValueBase) As RowViewCollection
            Me.LoadIfNeeded()
            ' Only a BooleanValue can match a key in this index; a Nothing item or any other cell
            ' value type, such as a DoubleValue, gets a fresh empty RowViewCollection.
            If TypeOf item Is CellValues.BooleanValue Then
                Return Me.GetInScopeRowsForValue(CType(item, CellValues.BooleanValue).Value)
            Else
                Return New RowViewCollection
            End If
        End Function

        ''' <summary>
        ''' Works like GetInScopeCellValues but reads FilteredInValues, after the filtered-in state
        ''' has been resolved.
        ''' </summary>
        Public Overrides Function GetFilteredInCellValues() As ReadOnlyCollection(Of CellValueBase)
            Me.ResolveFilteredInIfNeeded()

            Dim result As New List(Of CellValueBase)
            Dim cellValue As CellValues.BooleanValue
            For Each value As Boolean In Me.FilteredInValues.GetAvailableValues()
                cellValue = New CellValues.BooleanValue(value)
                result.Add(cellValue)
            Next

            Return result.AsReadOnly()
        End Function

        Public Overrides Function GetFilteredInRowsForCellValue(ByVal item As CellValueBase) As RowViewCollection
            'NB. Returned "filteredIn" rows cannot be output rows (as
            'we lack a selector.
            Me.ResolveFilteredInIfNeeded()
            ' Uses the same type test as the in-scope lookup, so a Nothing item or a non-Boolean
            ' cell value returns an empty collection.
            If TypeOf item Is CellValues.BooleanValue Then
                Return Me.GetFilteredInRowsForValue(CType(item, CellValues.BooleanValue).Value)
            Else
                Return New RowViewCollection
            End If
        End Function

#End Region

    End Class

End Namespace
