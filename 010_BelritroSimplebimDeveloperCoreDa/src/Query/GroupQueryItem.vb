' Keeps a set of distinct integer group keys taken from row groups and turns them back into groups
' against a given model. The constructor reads each group's KeyValue into the set. Groups resolves
' each stored key through the model. Serialization writes the count and then each key into a
' nested stream section. Equality compares the two key sets and ignores order, and cloning copies
' the keys directly.
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace Query
Partial Public Class GroupQueryItem
    Inherits RowQueryItem

    ''' <summary>
    ''' Distinct group key values; duplicate inputs end up as one entry, and enumeration order is
    ''' whatever the HashSet yields.
    ''' </summary>
    Private _groups As HashSet(Of Integer)

    Public Sub New(ByVal items As IEnumerable(Of RowGroupBase))
        _groups = New HashSet(Of Integer)()

        For Each p As RowGroupBase In items
            If Not _groups.Contains(p.KeyValue) Then
                _groups.Add(p.KeyValue)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Keys with no matching group in the given model are skipped, so the result can be shorter
    ''' than the set; for example, keys {3, 7} where only 3 exists in the model give one group.
    ''' </summary>
    Public Function Groups(ByVal model As Model) As RowGroupReadOnlyCollection
        Dim result As RowGroupCollection
        Dim pBase As RowGroupBase

        pBase = Nothing

        result = New RowGroupCollection()

        For Each i As Integer In _groups
            If model.Groups.TryGetGroup(New Identification.GroupKey(i), pBase) Then
                result.Add(pBase)
            End If
        Next

        Return result.AsReadOnly()
    End Function

    Friend Overrides Sub AppendToStreamAsSubSection(section As StreamSectionWriter)
        Dim pGroupsSection As StreamSectionWriter = Nothing

        ' A section tagged 56 nested under the caller's section, holding an Int32 count followed
        ' by one Int32 per key in set enumeration order.
        pGroupsSection = New StreamSectionWriter(56, section)

        pGroupsSection.WriteInt32(_groups.Count())

        For Each pGroup As Integer In _groups
            pGroupsSection.WriteInt32(pGroup)
        Next

        pGroupsSection.Close()
    End Sub

    Friend Overrides Function EqualsInternal(other As QueryItemBase) As Boolean
        Dim pXl As GroupQueryItem
        If Not TypeOf other Is GroupQueryItem Then Return False

        pXl = CType(other, GroupQueryItem)

        ' Because both sets hold distinct values, equal counts plus every key of this set being
        ' found in the other means the sets are equal.
        If Not _groups.Count() = pXl._groups.Count() Then

            Return False
        Else
            For Each p As Integer In _groups
                If Not pXl._groups.Contains(p) Then
                    Return False
                End If
            Next
        End If

        Return True
    End Function

    Public Overrides Function Clone() As QueryItemBase
        Dim result As GroupQueryItem

        ' Starting from an empty sequence gives an empty set, so keys can be copied without
        ' needing groups or a model.
        result = New GroupQueryItem(Enumerable.Empty(Of RowGroupBase)())

        For Each p As Integer In _groups
            result._groups.Add(p)
        Next

        Return result
    End Function

End Class
End Namespace
