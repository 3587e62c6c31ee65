' Three index classes give date, date-time and time-of-day columns a typed, cell-value view over
' their generic ColumnViewIndex base. The date and date-time indexes both store raw DateTime
' values and differ only in which cell-value wrapper they accept and produce. Each index turns raw
' values from the base InScopeValues or FilteredInValues into cell values. It also unwraps a
' matching cell value to find its rows. Each in-scope method calls LoadIfNeeded first, and each
' filtered-in method calls ResolveFilteredInIfNeeded first, so the base state is ready before it
' is read.
Imports System.Collections.ObjectModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace DataModelView

    Partial Public Class ColumnViewDateIndex
        Inherits ColumnViewIndex(Of DateTime)

#Region " Constructor "

        ''' <summary>
        ''' Passes a parent date index and a set of rows to the base constructor, unlike the
        ''' constructor that takes a ColumnView.
        ''' </summary>
        Friend Sub New(parent As ColumnViewDateIndex, rows As RowViewCollection)
            MyBase.New(parent, rows)
        End Sub

        ''' <summary>
        ''' The main index of a column view.
        ''' </summary>
        Friend Sub New(parent As ColumnView)
            MyBase.New(parent)
        End Sub

#End Region

        Public Overrides Function GetInScopeCellValues() As ReadOnlyCollection(Of CellValueBase)
            ' Loading must happen before InScopeValues is read, or the enumeration below could see
            ' values that were never filled in.
            LoadIfNeeded()

            'GetInScopeCellValues
            Dim values As New List(Of CellValueBase)
            ' Each raw DateTime is wrapped in a new DateValue, in the order that
            ' GetAvailableValues returns them.
            For Each Value As DateTime In InScopeValues.GetAvailableValues()
                values.Add(New CellValues.DateValue(Value))
            Next

            ' The freshly built list is handed out read-only, so callers cannot add or remove
            ' values.
            Return values.AsReadOnly
        End Function

        Public Overrides Function GetInScopeRowsForCellValue(item As CellValueBase) As RowViewCollection
            Dim value As RowViewCollection

            Me.LoadIfNeeded()

            ' Only a DateValue matches here. A DateTimeValue holding the same instant falls to the
            ' else branch, although both index types store DateTime.
            If TypeOf item Is CellValues.DateValue Then
                value = GetInScopeRowsForValue(CType(item, CellValues.DateValue).Value)
            Else
                ' An item of another type gets a new empty collection rather than Nothing, so
                ' callers can enumerate the result without a null check.
                value = New RowViewCollection()
            End If

            Return value

        End Function

        Public Overrides Function GetFilteredInCellValues() As ReadOnlyCollection(Of CellValueBase)
            ' Filtered-in values have their own resolve step, separate from the in-scope
            ' LoadIfNeeded, and it must run before FilteredInValues is read.
            ResolveFilteredInIfNeeded()

            Dim values As New List(Of CellValueBase)
            For Each Value As DateTime In FilteredInValues.GetAvailableValues()
                values.Add(New CellValues.DateValue(Value))
            Next

            Return values.AsReadOnly
        End Function


        Public Overrides Function GetFilteredInRowsForCellValue(item As CellValueBase) As RowViewCollection
            Dim value As RowViewCollection

            ResolveFilteredInIfNeeded()

            If TypeOf item Is CellValues.DateValue Then
                ' The DateValue is unwrapped to its DateTime, and the base class looks up rows by
                ' that raw value.
                value = GetFilteredInRowsForValue(CType(item, CellValues.DateValue).Value)
            Else
                value = New RowViewCollection
            End If

            Return value
        End Function


    End Class

    Partial Public Class ColumnViewDateTimeIndex
        Inherits ColumnViewIndex(Of DateTime)

#Region " Constructor "

        ''' <summary>
        ''' Passes a parent date-time index and a set of rows to the base constructor.
        ''' </summary>
        Friend Sub New(parent As ColumnViewDateTimeIndex, rows As RowViewCollection)
            MyBase.New(parent, rows)
        End Sub

        ''' <summary>
        ''' The main index of a column view.
        ''' </summary>
        Friend Sub New(parent As ColumnView)
            MyBase.New(parent)
        End Sub

#End Region

        Public Overrides Function GetInScopeCellValues() As ReadOnlyCollection(Of Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValueBase)
            LoadIfNeeded()

            'GetInScopeCellValues
            Dim values As New List(Of CellValueBase)
            For Each Value As DateTime In InScopeValues.GetAvailableValues()
                ' Values are wrapped as DateTimeValue here, not as DateValue, even though the
                ' stored type is DateTime just as in the date index.
                values.Add(New CellValues.DateTimeValue(Value))
            Next

            Return values.AsReadOnly
        End Function

        Public Overrides Function GetInScopeRowsForCellValue(item As CellValueBase) As RowViewCollection
            Dim value As RowViewCollection

            Me.LoadIfNeeded()

            ' Only a DateTimeValue matches, so a DateValue passed to this index returns an empty
            ' collection.
            If TypeOf item Is CellValues.DateTimeValue Then
                value = GetInScopeRowsForValue(CType(item, CellValues.DateTimeValue).Value)
            Else
                value = New RowViewCollection()
            End If

            Return value
        End Function

        Public Overrides Function GetFilteredInCellValues() As ReadOnlyCollection(Of Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValueBase)
            ResolveFilteredInIfNeeded()

            Dim values As New List(Of CellValueBase)
            For Each Value As DateTime In FilteredInValues.GetAvailableValues()
                values.Add(New CellValues.DateTimeValue(Value))
            Next

            Return values.AsReadOnly
        End Function

        Public Overrides Function GetFilteredInRowsForCellValue(item As CellValueBase) As RowViewCollection
            ' Resolution runs before the type check, so it also happens when the item does not
            ' match.
            ResolveFilteredInIfNeeded()

            Dim value As RowViewCollection

            If TypeOf item Is CellValues.DateTimeValue Then
                value = GetFilteredInRowsForValue(CType(item, CellValues.DateTimeValue).Value)
            Else
                value = New DataModelView.RowViewCollection()
            End If

            Return value
        End Function


    End Class

    Partial Public Class ColumnViewTimeOfDayIndex
        Inherits ColumnViewIndex(Of DataModel.CellValues.TimeOfDay)

#Region " Constructor "

        ''' <summary>
        ''' Passes a parent time-of-day index and a set of rows to the base constructor.
        ''' </summary>
        Friend Sub New(parent As ColumnViewTimeOfDayIndex, rows As RowViewCollection)
            MyBase.New(parent, rows)
        End Sub

        ''' <summary>
        ''' The main index of a column view.
        ''' </summary>
        Friend Sub New(parent As ColumnView)
            MyBase.New(parent)
        End Sub

#End Region

        Public Overrides Function GetInScopeCellValues() As ReadOnlyCollection(Of Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValueBase)
            LoadIfNeeded()

            'GetInScopeCellValues
            Dim values As New List(Of CellValueBase)
            ' Each stored TimeOfDay is wrapped in a TimeOfDayValue cell value.
            For Each Value As DataModel.CellValues.TimeOfDay In InScopeValues.GetAvailableValues()
                values.Add(New DataModel.CellValues.TimeOfDayValue(Value))

            Next

            Return values.AsReadOnly
        End Function

        Public Overrides Function GetInScopeRowsForCellValue(item As CellValueBase) As RowViewCollection
            Dim value As RowViewCollection

            LoadIfNeeded()

            If TypeOf item Is DataModel.CellValues.TimeOfDayValue Then
                ' The TimeOfDayValue is unwrapped to its TimeOfDay key for the in-scope row
                ' lookup.
                value = GetInScopeRowsForValue(CType(item, DataModel.CellValues.TimeOfDayValue).Value)
            Else
                value = New RowViewCollection()
            End If

            Return value
        End Function

        Public Overrides Function GetFilteredInCellValues() As ReadOnlyCollection(Of Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValueBase)
            ResolveFilteredInIfNeeded()

            Dim values As New List(Of CellValueBase)
            For Each Value As DataModel.CellValues.TimeOfDay In FilteredInValues.GetAvailableValues()
                values.Add(New DataModel.CellValues.TimeOfDayValue(Value))

            Next

            Return values.AsReadOnly
        End Function


        Public Overrides Function GetFilteredInRowsForCellValue(item As CellValueBase) As RowViewCollection
            Dim value As RowViewCollection

            ' Filtered-in values are resolved before the lookup, as in the other two index
            ' classes.
            ResolveFilteredInIfNeeded()

            If TypeOf item Is DataModel.CellValues.TimeOfDayValue Then
                value = GetFilteredInRowsForValue(CType(item, DataModel.CellValues.TimeOfDayValue).Value)
            Else
                ' A non-time-of-day item yields a new empty collection.
                value = New RowViewCollection()

            End If


            Return value
        End Function


    End Class

End Namespace
