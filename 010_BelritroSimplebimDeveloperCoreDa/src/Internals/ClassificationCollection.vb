Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace Global.Internals

''' <summary>
''' Defines a fast-access collection of <see cref="ClassificationBase"/> ordered by <see cref="ClassificationKey.Value"/>.
''' </summary>
Friend Class ClassificationCollection
    Implements IEnumerable(Of ClassificationBase)

#Region "Private Fields"

    ''' <summary>
    ''' The internal collection that represents a list.
    ''' </summary>
    Private m_items As List(Of ClassificationBase)

    ''' <summary>
    ''' The maximum ID of the collection items.
    ''' </summary>
    Private m_indexMax As Integer

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Instantiates an empty collection.
    ''' </summary>
    Friend Sub New()

        ' When an empty collection, set the maximum ID to an invalid value.
        m_indexMax = -1
        ' Starting at -1 means the first ID must be zero or above, so negative IDs are never
        ' accepted.
        m_items = New List(Of ClassificationBase)
    End Sub

    ''' <summary>
    ''' Instantiates an empty collection with a determined initial capacity.
    ''' </summary>
    ''' <param name="capacity">The initial capacity of the collection.</param>
    Friend Sub New(ByVal capacity As Integer)

        ' When an empty collection, set the maximum ID to an invalid value.
        m_indexMax = -1
        m_items = New List(Of ClassificationBase)(capacity)
    End Sub

#End Region

#Region "Friend Methods"

    ''' <summary>
    ''' Sets the capacity to the actual number of elements in the list.
    ''' </summary>
    Friend Sub TrimExcess()

        m_items.TrimExcess()
    End Sub

    ''' <summary>
    ''' Add a new item to the collection.
    ''' </summary>
    ''' <param name="classification">The classification to be added.</param>
    Friend Sub Add(ByVal classification As ClassificationBase)

        ' The index provides the location in the internal collection.
        Dim index As Integer

        ' Get the ID of the classification.
        With classification.Key
            ' A Nothing classification fails here before anything is stored, so the list never
            ' holds Nothing and Contains can rely on a Nothing lookup meaning absent.
            index = .Value
        End With

        ' Add the element only if its ID is above the maximum ID, otherwise, it's not allowed.
        If index > m_indexMax Then

            m_items.Add(classification)
            ' Recording the last added ID keeps the list strictly ascending, which both lookup
            ' paths in IndexOf depend on.
            m_indexMax = index
        Else

            ' Duplicate or lower IDs are rejected here and the list is left unchanged.
            Throw New ArgumentException(CacheManager.Literals.CH32)
        End If
    End Sub

    ''' <summary>
    ''' Gets the number of elements contained in the collection. 
    ''' </summary>
    Friend ReadOnly Property Count() As Integer
        Get
            Return m_items.Count
        End Get
    End Property

    ''' <summary>
    ''' Gets a non-modifiable collection
    ''' </summary>
    Friend Function AsReadOnly() As ObjectModel.ReadOnlyCollection(Of ClassificationBase)

        ' The wrapper is a view over the live list, so it reflects later additions and removals.
        Return m_items.AsReadOnly()
    End Function

    ''' <summary>
    ''' Gets the item with the given ID, or nothing if it doesn't exist.
    ''' </summary>
    ''' <param name="id">The ID of the item to be provided.</param>
    Default Friend ReadOnly Property Item(ByVal id As Integer) As ClassificationBase
        Get
            Return FindItem(id)
        End Get
    End Property

    ''' <summary>
    ''' Checks is an item is contained in the collection.
    ''' </summary>
    ''' <param name="id">The ID to check.</param>
    Friend ReadOnly Property Contains(ByVal id As Integer) As Boolean
        Get
            Return Item(id) IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Removes the given ID from the collection.
    ''' </summary>
    ''' <param name="id">The ID to remove.</param>
    Friend Function Remove(ByVal id As Integer) As Boolean

        ' Get the internal index of the element.
        Dim i As Integer = IndexOf(id)

        ' Verify if the element exist.
        If i <> -1 Then

            ' Later items shift down one place, and the maximum ID stays as it was.
            m_items.RemoveAt(i)
        Else

            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Removes all elements from the collection.
    ''' </summary>
    Friend Sub Clear()

        ' The maximum ID is not reset here, so later Add calls still need IDs above the highest
        ' ever added.
        m_items.Clear()
    End Sub

    ''' <summary>
    ''' Attempts to get the item by the given ID.
    ''' </summary>
    ''' <param name="id">The appropiated ID.</param>
    Friend Function TryGetValue(ByVal id As Integer, ByRef result As ClassificationBase) As Boolean

        ' Provide the item if exist.
        Dim item As ClassificationBase = FindItem(id)

        ' Verify the existance of the element, then assign if needed.
        If item IsNot Nothing Then

            result = item
            Return True
        Else

            ' The result argument is left untouched when the ID is not found.
            Return False
        End If
    End Function

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Returns the item with the given ID.
    ''' </summary>
    ''' <param name="key">The ID of the item to be provided.</param>
    Private Function FindItem(ByVal key As Integer) As ClassificationBase

        ' Due the elements are not assigned to an internal array, get the index of the array.
        Dim index As Integer = IndexOf(key)

        ' Verify the existence of the item.
        If index = -1 Then

            Return Nothing
        Else

            Return m_items(index)
        End If
    End Function

    ''' <summary>
    ''' Returns the internal index given an ID.
    ''' </summary>
    ''' <param name="id">The appropiated ID</param>
    Private Function IndexOf(ByVal id As Integer) As Integer

        ' Verify if the collection is empty or not, in the affirmative case return an invalid index.
        If m_items.Count = 0 Then

            Return -1
        Else

            Dim firstId As Integer
            Dim lastId As Integer

            ' Get the IDs of the first and the last classifications.
            With m_items(0).Key
                firstId = .Value
            End With

            With m_items(m_items.Count - 1).Key
                lastId = .Value
            End With

            Dim classifcationsCount As Integer = m_items.Count

            ' When the IDs are consecutive, the index is the offset from the first ID.
            If lastId - firstId + 1 <> classifcationsCount Then

                ' The count differs from the ID span when there are gaps. For example, IDs 3, 5
                ' and 9 span 7 but hold only 3 items. This search relies on the ascending order
                ' that Add enforces.
                Dim firstBase0Index As Integer = 0
                Dim lastBase0Index As Integer = classifcationsCount - 1

                ' The range shrinks every pass, so the loop ends once it is empty without a match.
                While firstBase0Index <= lastBase0Index

                    ' Starts from the middle of the search range.
                    Dim middleBase0Index As Integer = CInt(Math.Floor((lastBase0Index + firstBase0Index) / 2))

                    ' I should get the ID of the classificaction at the possible locations of index.
                    With m_items(middleBase0Index).Key

                        ' Verify the search value is above or below the locatio of possible values.
                        If id > .Value Then

                            ' The search location is below.
                            firstBase0Index = middleBase0Index + 1
                        ElseIf id < .Value Then

                            ' The search location is above
                            lastBase0Index = middleBase0Index - 1
                        Else

                            ' The exact match.
                            Return middleBase0Index
                        End If
                    End With
                End While

                ' The intent was explicity set to an exact match, if it reach this sentence, the item was not found.
                Return -1
            Else

                ' An ID outside the range of consecutive IDs is not contained.
                If id < firstId OrElse id > lastId Then

                    Return -1
                End If

                ' With strictly increasing IDs and no gaps, an item's position equals its distance
                ' from the first ID. For example, with IDs 10 to 14 in five items, ID 12 is at
                ' index 2.
                Return id - firstId
            End If
        End If
    End Function

#End Region

#Region "Interface Implementations"

    ''' <summary>
    ''' Items are enumerated in ascending ID order.
    ''' </summary>
    Public Function GetEnumerator() As IEnumerator(Of ClassificationBase) Implements IEnumerable(Of ClassificationBase).GetEnumerator
        Return m_items.GetEnumerator()
    End Function

    Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function

#End Region

End Class
End Namespace
