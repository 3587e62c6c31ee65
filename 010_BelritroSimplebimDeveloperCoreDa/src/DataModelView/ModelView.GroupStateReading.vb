' Restores a model view's row-group scope and filter state from a serialized stream section, and
' rebuilds its per-table classifications. ReadGroupStates reads interleaved key and flag pairs,
' while ReadGroupLists reads all in-scope keys first and then a separate list of filtered-in keys
' resolved against them. The classifications are rebuilt from InScopeTables as they stand when
' called.
Imports System.Math

Imports JalroNia.Core.Math.Vector

Imports Belritro.Core.Application
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization



Namespace DataModelView


    Partial Public MustInherit Class ModelView


#Region "MEMBERS" '============================================================'MEMBERS
        ''' <summary>
        ''' Replaced with a new collection, not cleared, each time the tables are classified.
        ''' </summary>
        Private _tableClassifications As TableViewClassificationCollection

#End Region 'MEMBERS'========================================================= MEMBERS
#Region "METHODS" '============================================================'METHODS

        Friend Sub InitializeTableClassifications()
            _tableClassifications = New TableViewClassificationCollection(Me)
            For Each table As TableView In InScopeTables
                bo8v5t51MPNIf1PSMj1(table)
            Next
        End Sub

        ''' <summary>
        ''' InScopeGroups is cleared first, but FilteredInGroups is not. Each entry takes two reads
        ''' in a fixed order, a key and then a flag, so a count of 2 consumes four values. A count
        ''' of zero or less reads no entries.
        ''' </summary>
        Friend Sub ReadGroupStates(reader As StreamSectionReader, reloading As Boolean)
            InScopeGroups.Clear()
            Dim groupCount As Integer = ReadInt32Value(reader)
            For index As Integer = 1 To groupCount
                Dim groupKeyValue As Integer = uOlsne5Nkeo4Y329FnD(Me.Cube, ReadInt32Value(reader))
                Dim isFilteredIn As Boolean = ReadBooleanValue(reader)
                Dim group As RowGroupBase = CType(uKFSSr5O9EhGLdsQZIk(Model.Groups, New GroupKey(groupKeyValue)), RowGroupBase)
                ' The view group returned by Add, not the model group, is what goes into
                ' FilteredInGroups.
                Dim viewGroup As RowViewGroup = CType(InScopeGroups.Add(group), RowViewGroup)
                If isFilteredIn Then
                    FilteredInGroups.Add(viewGroup)
                End If
            Next
        End Sub

        Friend Sub ResetTableClassifications()
            _tableClassifications = New TableViewClassificationCollection(Me)
            For Each table As TableView In InScopeTables
                bo8v5t51MPNIf1PSMj1(table)
            Next
        End Sub

        ''' <summary>
        ''' Unlike ReadGroupStates, this appends to InScopeGroups without clearing it. For example,
        ''' 3 in-scope keys are followed by a count and then the filtered keys.
        ''' </summary>
        Friend Sub ReadGroupLists(reader As StreamSectionReader, reloading As Boolean)
            Dim groupCount As Integer = ReadInt32Value(reader)
            For index As Integer = 1 To groupCount
                Dim groupKeyValue As Integer = uOlsne5Nkeo4Y329FnD(Me.Cube, ReadInt32Value(reader))
                Dim group As RowGroupBase = CType(uKFSSr5O9EhGLdsQZIk(Model.Groups, New GroupKey(groupKeyValue)), RowGroupBase)
                InScopeGroups.Add(group)
            Next

            Dim filteredCount As Integer = ReadInt32Value(reader)
            For index As Integer = 1 To filteredCount
                Dim groupKeyValue As Integer = uOlsne5Nkeo4Y329FnD(Me.Cube, ReadInt32Value(reader))
                ' Filtered keys are looked up in InScopeGroups, so each one must also appear in
                ' the first list.
                FilteredInGroups.Add(CType(kPtTZR54UAhmONWCta7(InScopeGroups, groupKeyValue), RowViewGroup))
            Next
        End Sub

#End Region 'METHODS'========================================================= METHODS
    End Class
End Namespace
