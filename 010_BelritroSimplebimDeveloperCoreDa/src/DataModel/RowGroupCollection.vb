' Holds row groups indexed by each group's GroupKey and offers bulk construction, merging, shallow
' cloning and a read-only view. TryGetMostSpecificCommonClassification walks every group's
' classification up its parent chain to find the ancestor that all groups share.
Imports System.Collections.ObjectModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace DataModel
Public NotInheritable Class RowGroupCollection
    Inherits KeyedCollection(Of GroupKey, RowGroupBase)

    ''' <summary>
    ''' Keys come from item.Key, so adding a group whose key is already present throws, including
    ''' from the constructors.
    ''' </summary>
    Protected Overloads Overrides Function GetKeyForItem(ByVal item As RowGroupBase) As GroupKey
        Return item.Key
    End Function

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal item As RowGroupBase)
        MyBase.New()
        Me.Add(item)
    End Sub

    Public Sub New(ByVal items As IEnumerable(Of RowGroupBase))
        MyBase.New()
        For Each group As RowGroupBase In items
            Me.Add(group)
        Next
    End Sub

    ''' <summary>
    ''' Unlike Add, groups whose key is already present are skipped, so the existing entry wins.
    ''' </summary>
    Public Sub Merge(ByVal other As IEnumerable(Of RowGroupBase))
        For Each rowGroup As RowGroupBase In other
            If Not Contains(rowGroup.Key) Then
                Add(rowGroup)
            End If
        Next
    End Sub


    ''' <summary>
    ''' Only the collection is new; it holds the same group objects.
    ''' </summary>
    Public Function Clone() As RowGroupCollection
        Dim copy As New RowGroupCollection

        For Each rowGroup As RowGroupBase In Me
            copy.Add(rowGroup)
        Next
        Return copy
    End Function

    Public Function AsReadOnly() As RowGroupReadOnlyCollection
        Return New RowGroupReadOnlyCollection(Me)
    End Function

    ''' <summary>
    ''' Returns False if any group lacks a classification or if the collection is empty; in both
    ''' cases commonClassification is left as passed in. Example: group one has C under B under the
    ''' root, and group two has B. Counts become C:1, B:2, and B matches Count 2.
    ''' </summary>
    Public Function TryGetMostSpecificCommonClassification(ByVal rootClassification As ClassificationBase,
                                                           ByRef commonClassification As ClassificationBase) As Boolean
        Dim found As Boolean

        'get most specific common root classifications
        Dim rootClassificationList As New Dictionary(Of ClassificationBase, Integer)

        Dim isFirstGroup As Boolean = True

        For Each group In Me

            If group.HasClassification Then
                Dim rootClassificationLocal As Identification.ClassificationBase = group.Classification

                While rootClassificationLocal IsNot rootClassification
                    ' Only the first group seeds the candidates; later groups can only raise
                    ' counts, never add new ones.
                    If isFirstGroup Then
                        rootClassificationList.Add(rootClassificationLocal, 1)
                    ElseIf rootClassificationList.ContainsKey(rootClassificationLocal) Then
                        rootClassificationList(rootClassificationLocal) += 1
                    End If

                    If rootClassificationLocal.HasParent Then
                        rootClassificationLocal = rootClassificationLocal.Parent
                    Else
                        Exit While
                    End If
                End While

                If isFirstGroup Then
                    isFirstGroup = False
                End If
            Else
                'group has no classification!
                Return False
            End If
        Next

        'get most specific common root classification:
        For Each item As KeyValuePair(Of ClassificationBase, Integer) In rootClassificationList
            ' A count equal to Count means the node appears in every group's chain.
            If item.Value = Me.Count Then
                commonClassification = item.Key
                found = True
                Exit For
            End If
        Next

        Return found
    End Function

End Class
End Namespace
