' Defines a dictionary pairing row groups with the rows removed from them, and a rule list owned
' by a rule-based row group. The rule list keeps its rules in a private List and forwards each
' call to it. Each call that changes the list then calls the owning group's SetNeedsUpdate, while
' reads, searches, copies and enumeration leave the group untouched, so callers can edit rules and
' rely on the group being flagged afterwards.
Imports Belritro.simplebim.Developer.Core.DataCube.Query

Namespace DataModel

    ''' <summary>
    ''' Stores removed rows (from query) for each rowgroup 
    ''' </summary>
    ''' <remarks></remarks>
    Public Class RowGroupsRemovedRows
        Inherits Dictionary(Of RowGroupBase, RowReadOnlyCollection)
    End Class


    Public Class RowGroupRuleCollection
        Implements IEnumerable(Of RowGroupRule)
        Implements IList(Of RowGroupRule)


        ''' <summary>
        ''' The owning group, fixed at construction and notified after each change.
        ''' </summary>
        Private parent As RuleBasedRowGroup
        Private rules As New List(Of RowGroupRule)


        ''' <summary>
        ''' Friend, so only code in this assembly can create a collection and bind it to its group.
        ''' </summary>
        Friend Sub New(parent As RuleBasedRowGroup)
            Me.parent = parent
        End Sub


        Public Sub Add(item As RowGroupRule) Implements ICollection(Of RowGroupRule).Add
            rules.Add(item)
            parent.SetNeedsUpdate()
        End Sub

        Public Sub Clear() Implements ICollection(Of RowGroupRule).Clear
            ' Flags the group even when the list was already empty.
            rules.Clear()
            parent.SetNeedsUpdate()
        End Sub

        Public Function Contains(item As RowGroupRule) As Boolean Implements ICollection(Of RowGroupRule).Contains
            Return rules.Contains(item)
        End Function

        Public Sub CopyTo(array() As RowGroupRule, arrayIndex As Integer) Implements ICollection(Of RowGroupRule).CopyTo
            rules.CopyTo(array, arrayIndex)
        End Sub

        Public ReadOnly Property Count As Integer Implements ICollection(Of RowGroupRule).Count
            Get
                Return rules.Count
            End Get
        End Property

        Public ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of RowGroupRule).IsReadOnly
            Get
                Return False
            End Get
        End Property

        Public Function Remove(item As RowGroupRule) As Boolean Implements ICollection(Of RowGroupRule).Remove
            ' Only a successful removal flags the group; removing an absent rule returns False and
            ' leaves the group as it was.
            If rules.Remove(item) Then
                parent.SetNeedsUpdate()
                Return True
            End If
            Return False
        End Function

        Public Function IndexOf(item As RowGroupRule) As Integer Implements IList(Of RowGroupRule).IndexOf
            Return rules.IndexOf(item)
        End Function

        Public Sub Insert(index As Integer, item As RowGroupRule) Implements IList(Of RowGroupRule).Insert
            rules.Insert(index, item)
            parent.SetNeedsUpdate()
        End Sub

        Default Public Property Item(index As Integer) As RowGroupRule Implements IList(Of RowGroupRule).Item
            Get
                Return rules.Item(index)
            End Get
            Set(value As RowGroupRule)
                ' Replacing a rule flags the group even if the new value is the same instance; an
                ' out-of-range index throws from the inner list before any flag is set.
                rules.Item(index) = value
                parent.SetNeedsUpdate()
            End Set
        End Property

        Public Sub RemoveAt(index As Integer) Implements IList(Of RowGroupRule).RemoveAt
            rules.RemoveAt(index)
            parent.SetNeedsUpdate()
        End Sub

        Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of RowGroupRule) Implements System.Collections.Generic.IEnumerable(Of RowGroupRule).GetEnumerator
            Return rules.GetEnumerator
        End Function

        Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

    End Class


End Namespace
