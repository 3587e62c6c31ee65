Option Explicit On
Option Strict On

Imports System.ComponentModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace DataModel

    ''' <summary>
    ''' A RowGroup with manual rows.
    ''' </summary>
    <DebuggerDisplay("{DebuggerDisplayValue}")> _
    Public Class ManualRowGroup
        Inherits RowGroupBase

#Region "Constructors"

        ''' <summary>
        ''' Create a new ManualRowGroup with the specified name and model.
        ''' </summary>
        ''' <param name="name">The Name for the new ManualRowGroup.</param>
        ''' <param name="model">The Model that should contain the new ManualRowGroup.</param>
        Public Sub New(ByVal name As String, ByVal model As Model)
            ' The classification is passed as Nothing, so a group made this way starts without
            ' one.
            MyClass.New(name, Nothing, model)
        End Sub

        ''' <summary>
        ''' Create a new ManualRowGroup with the specified name, classification and model.
        ''' </summary>
        ''' <param name="name">The Name for the new ManualRowGroup.</param>
        ''' <param name="classification">The Classification for the new ManualRowGroup.</param>
        ''' <param name="model">The Model that should contain the new ManualRowGroup.</param>
        Public Sub New(ByVal name As String, ByVal classification As ClassificationBase, ByVal model As Model)
            MyBase.New(name, classification, model)
        End Sub

        ''' <summary>
        ''' For internal use only
        ''' </summary>
        ''' <param name="parent"></param>
        ''' <param name="name"></param>
        ''' <param name="classification"></param>
        ''' <param name="model"></param>
        ''' <remarks></remarks>
        Friend Sub New(ByVal parent As ModelRowGroupCollection, ByVal name As String, ByVal classification As ClassificationBase, ByVal model As Model)
            MyBase.New(parent, name, classification, model)

        End Sub

#End Region


        ''' <summary>
        ''' The section holds a count N, then N pairs of integers (table key, row key). For example,
        ''' two rows give 1 + 2 × 2 = 5 integers.
        ''' </summary>
        Protected Overrides Sub AppendChildToStream(ByVal section As StreamSectionWriter)
            'Write the number of manual rows stored by this RowGroupData
            Dim dataSection As New StreamSectionWriter(TypeIdentifier.RowGroupManualRows, section)
            ' The count goes first so a reader knows how many pairs follow. An empty group writes
            ' only this zero.
            dataSection.WriteIntegerInline(RowsInternal.Count)
            'Write the RowKeyValue for each row stored by this RowGroupData
            For Each rowKv As Row In RowsInternal
                ' In each pair the table key comes before the row key. A reader must take them in
                ' this same order, or the keys are swapped.
                dataSection.WriteIntegerInline(rowKv.TableKeyValue)
                dataSection.WriteIntegerInline(rowKv.KeyValue)
            Next
            ' Commit is called only after the count and every pair have been written, so the
            ' section is complete when committed.
            dataSection.Commit()
        End Sub

        Protected Overrides Sub HandlePrepareReplace(ByVal other As RowGroupBase)
        End Sub


        ''' <summary>
        ''' Gets the GroupType of this rowgroup
        ''' </summary>
        Public Overrides ReadOnly Property GroupType As RowGroupType
            Get
                Return RowGroupType.Manual
            End Get
        End Property

        ''' <summary>
        ''' A manual group keeps its own rows rather than computing them, so UpdateRowsIfNeeded
        ''' leaves them unchanged.
        ''' </summary>
        Public Overrides ReadOnly Property CanHaveLocalRows As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property CanFilterChildGroups As Boolean
            Get
                Return True
            End Get
        End Property

#Region "Groups"

        ''' <summary>
        ''' Add a new Row to this collection.
        ''' </summary>
        ''' <param name="item">The Row item to add to this collection.</param>
        ''' <remarks></remarks>
        Public Function AddRow(ByVal item As Row) As Boolean
            Return AddRowInternal(item)
        End Function

        Public Function AddRows(ByVal items As IEnumerable(Of Row)) As RowReadOnlyCollection
            ' Callers get a read-only view, so they cannot change the returned collection.
            Return AddRowsInternal(items).AsReadOnly
        End Function

        Friend Function AddRowsWithRemovedRows(ByVal items As IEnumerable(Of Row), ByVal removedRows As RowGroupsRemovedRows) As Query.RowReadOnlyCollection
            ' Unlike AddRows, this passes removedRows on to AddRowsInternal together with the new
            ' rows.
            Return AddRowsInternal(items, removedRows).AsReadOnly
        End Function

        Public Sub SetRows(ByVal items As IEnumerable(Of Row))
            ' The items are copied into a new collection first, so a lazy sequence is enumerated
            ' only once. The group also never keeps the caller's enumerable.
            Dim rows As New RowCollection
            For Each item As Row In items
                rows.Add(item)
            Next
            SetRowsInternal(rows, False)
        End Sub

        ''' <summary>
        ''' Remove the specified Row from this collection.
        ''' </summary>
        ''' <param name="item">The Row to remove.</param>
        ''' <returns>True is the row was removed; otherwise False.</returns>
        ''' <remarks></remarks>
        Public Function RemoveRow(ByVal item As Row) As Boolean
            Return RemoveRowInternal(item)
        End Function

        Public Function RemoveRows(ByVal items As IEnumerable(Of Row)) As RowReadOnlyCollection
            Return RemoveRowsInternal(items)
        End Function

        ''' <summary>
        ''' Clear all rows from this collection.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub ClearRows()
            ClearRowsInternal()
        End Sub

        Protected Overrides Sub UpdateRowsIfNeeded()
            ' This group type contains rows, so do not calculate or change anything.
        End Sub

        Friend Overrides Sub HandleParentGroupChanged()
        End Sub

        Protected Overrides Sub HandleChildGroupAdded(ByVal item As RowGroupBase)
            ' this group type does not change the rows of its childs
        End Sub

        Protected Overrides Sub HandleChildGroupRemoved(ByVal item As RowGroupBase)
            ' this group type does not change the rows of its childs
        End Sub

        ''' <summary>
        ''' Get a value that can be used by the Debugger to display this object.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <EditorBrowsable(EditorBrowsableState.Never)>
        Public Overrides ReadOnly Property DebuggerDisplayValue As String
            Get
                Return Me(Thesaurus.kPnc0(11394))
            End Get
        End Property

        Protected Overrides Sub HandleBaseDisposing()

        End Sub

#End Region

    End Class

End Namespace
