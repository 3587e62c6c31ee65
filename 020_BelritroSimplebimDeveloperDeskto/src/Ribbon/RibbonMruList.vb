Imports System.Collections.ObjectModel

Namespace Ribbon
''' <summary>
''' Key 1 holds the most recent entry, and keys run from 1 with no gaps, so key order is recency
''' order.
''' </summary>
Public Class RibbonMruList
    Inherits RibbonToolBase

    Private m_MaxItems As Integer
    Private m_Items As SortedList(Of Integer, RibbonListItem)
    Private m_Scope As String
    Private m_Name As String

    Public Sub New(ByVal key As String, ByVal caption As String, ByVal maxItems As Integer)
        MyBase.New(key, caption)
        InitializeMRU(maxItems)
    End Sub

    Private Sub InitializeMRU(ByVal maxItems As Integer)
        m_MaxItems = maxItems
        m_Items = New SortedList(Of Integer, RibbonListItem)

    End Sub

    ''' <summary>
    ''' Gets the name of the list
    ''' </summary>
    Public Property Name() As String
        Get
            If String.IsNullOrEmpty(m_Name) Then
                Return m_Scope
            Else
                Return m_Name
            End If
        End Get
        Set(ByVal value As String)
            m_Name = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the maximum number of items this list can hold
    ''' </summary>
    Public ReadOnly Property MaxItems() As Integer
        Get
            Return m_MaxItems
        End Get
    End Property

    ''' <summary>
    ''' Gets the unique code of this MRU list used to separate this list from other identical MRU lists
    ''' </summary>
    Public Property Scope() As String
        Get
            Return m_Scope
        End Get
        Set(ByVal value As String)
            m_Scope = value
        End Set
    End Property

    ''' <summary>
    ''' Sets the initial list of items that appear in the menu
    ''' </summary>
    Public Sub SetInitialItems(ByVal items As List(Of RibbonListItem))
        ' Entries past MaxItems are dropped, and ListChanged is not raised.
        m_Items = New SortedList(Of Integer, RibbonListItem)
        Dim index As Integer = 1
        For Each item As RibbonListItem In items
            If index > Me.MaxItems Then Exit For
            m_Items.Add(index, item)
            index += 1
        Next item
    End Sub

    ''' <summary>
    ''' Gets the items that appear in the menu
    ''' </summary>
    Public ReadOnly Property Items() As ReadOnlyCollection(Of RibbonListItem)
        Get
            ' Each call returns a new copy, so later changes to the list do not show in it.
            Return CreateItemList.AsReadOnly()
        End Get
    End Property

    ''' <summary>
    ''' Adds an item to the list. If the item already exists it gets moved to the top of the list.
    ''' </summary>
    Public Sub AddItem(ByVal item As RibbonListItem)
        Dim list As List(Of RibbonListItem) = CreateItemList()
        ' Matching uses the item's own equality, and a match is taken out so it reappears only at
        ' key 1.
        If list.Contains(item) Then
            list.Remove(item)
        End If
        m_Items = New SortedList(Of Integer, RibbonListItem)
        m_Items.Add(1, item)
        Dim index As Integer = 1
        ' Example with MaxItems 3: adding B to [A, B, C] gives [B, A, C], and adding D gives [D,
        ' A, B], dropping C.
        For Each item In list
            index += 1
            If index > m_MaxItems Then Exit For
            m_Items.Add(index, item)
        Next item
        RaiseEvent ListChanged(Me, New System.EventArgs())
    End Sub

    ''' <summary>
    ''' Triggered when the list items are changed
    ''' </summary>
    Public Event ListChanged(ByVal sender As RibbonMruList, ByVal e As System.EventArgs)

    ''' <summary>
    ''' Translates the internal sorted list to a standard list
    ''' </summary>
    Private Function CreateItemList() As List(Of RibbonListItem)
        Dim myItems As New List(Of RibbonListItem)
        ' SortedList enumerates by ascending key, so the result runs from most to least recent.
        For Each pair As KeyValuePair(Of Integer, RibbonListItem) In m_Items
            myItems.Add(pair.Value)
        Next pair
        Return myItems
    End Function

End Class
End Namespace
