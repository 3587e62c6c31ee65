' Keeps an ordered list of menu items that belong either to a button or to a parent menu item,
' depending on which constructor built it. Add and Remove change the list and then tell the owning
' button so it can react. A collection owned by a menu item tells no one. Enumeration and Sort
' work directly on the inner list.
Namespace Ribbon
Public Class RibbonMenuItemCollection
    Implements IEnumerable(Of RibbonMenuItem)

    Private m_Items As New List(Of RibbonMenuItem)
    ''' <summary>
    ''' Only one of these is set, by whichever constructor ran, and the other stays Nothing.
    ''' </summary>
    Private m_ItemsParent As RibbonButton, m_MenuParent As RibbonMenuItem

    ''' <summary>
    ''' Constructor for menu items object
    ''' </summary>
    Friend Sub New(ByVal parent As RibbonButton)
        m_ItemsParent = parent
    End Sub

    ''' <summary>
    ''' Constructor for Sub-menu-Items
    ''' </summary>
    Friend Sub New(ByVal parent As RibbonMenuItem)
        m_MenuParent = parent
    End Sub

    ''' <summary>
    ''' Returns the number of items in the collection
    ''' </summary>
    Public ReadOnly Property Count() As Integer
        Get
            Return m_Items.Count
        End Get
    End Property

    ''' <summary>
    ''' Adds a menu item
    ''' </summary>
    Public Sub Add(ByVal item As RibbonMenuItem)
        m_Items.Add(item)
        Select Case True
            Case Not m_ItemsParent Is Nothing
                ' The index is the new item's position after it is appended, so adding a third
                ' item reports index 2.
                m_ItemsParent.NotifyMenuItemAdded(item, m_Items.Count - 1)
        End Select
    End Sub

    ''' <summary>
    ''' Removes a Sub-menu-item
    ''' </summary>
    Public Function Remove(ByVal key As String) As Boolean
        Dim item As RibbonMenuItem = Nothing
        For Each current As RibbonMenuItem In Me
            ' Only the first item with a matching key is taken, so later duplicates stay in the
            ' list.
            If current.Key = key Then
                item = current
                Exit For
            End If
        Next
        If item Is Nothing Then Return False
        m_Items.Remove(item)
        Select Case True
            Case Not m_ItemsParent Is Nothing
                m_ItemsParent.NotifyMenuItemRemoved(item)
            ' The item has already left the list by this point, so False can mean it was removed
            ' but no button was told.
            Case Else
                Return False
        End Select
        Return True
    End Function

    ''' <summary>
    ''' Sorts the item list
    ''' </summary>
    Public Sub Sort(ByVal comparer As IComparer(Of RibbonMenuItem))
        ' Reordering sends no notice to the owning button.
        m_Items.Sort(comparer)
    End Sub


    Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of RibbonMenuItem) Implements System.Collections.Generic.IEnumerable(Of RibbonMenuItem).GetEnumerator
        Return m_Items.GetEnumerator
    End Function
    Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function

End Class
End Namespace
