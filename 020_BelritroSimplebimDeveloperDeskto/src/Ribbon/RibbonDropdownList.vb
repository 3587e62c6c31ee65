' A ribbon dropdown that keeps an ordered list of items and one selected item, and raises events
' when items are added, removed or cleared or the selection changes. Every selection change goes
' through OnChanged, which raises ItemSelected. That event is not raised between BeginUpdate and
' EndUpdate, or while an ItemSelected handler is already running. Adding the first item selects
' it, and removing the selected item moves the selection to a neighbouring item.
Imports System.Collections.ObjectModel

Namespace Ribbon
  Public Class RibbonDropdownList
    Inherits RibbonToolBase

#Region "Article 1"
  Private _selectedItem As RibbonListItem

        Public Sub New(key As String, caption As String)
            MyBase.New(key, caption)
        End Sub

  Public Property InitialWidth As Integer
  Public Property SelectedItem As RibbonListItem
    Get
      Return _selectedItem
    End Get
    Set(value As RibbonListItem)
      ' _ignore is True while ItemSelected is being raised, so a handler that sets SelectedItem
      ' has no effect; this prevents re-entrant selection loops.
      If _ignore Then Return
      If Not Object.Equals(value, _selectedItem) Then
        _selectedItem = value
        OnChanged()
      End If
    End Set
  End Property

  Public Function SelectItemByName(name As String) As Boolean
    Dim item As RibbonListItem
    For Each item In _items

      ' The comparison is exact and case-sensitive, and the first matching item is selected. On
      ' False the selection is left unchanged.
      If item.DisplayText = name Then
        SelectedItem = item
        Return True
      End If

    Next
    Return False
  End Function

  Public Function SelectItemByValue(value As Object) As Boolean
    Dim item As RibbonListItem
    For Each item In _items

      If item.DataValue.Equals(value) Then
        SelectedItem = item
        Return True
      End If

    Next
    Return False
  End Function

#End Region

#Region "Article 2"
  Private ReadOnly _items As New List(Of RibbonListItem)
  Public Function Items() As ReadOnlyCollection(Of RibbonListItem)
    Return _items.AsReadOnly
  End Function

  Public Sub AddItem(value As Object, text As String)
    Dim item As New RibbonListItem(value, text)
    _items.Add(item)

    RaiseEvent ItemAdded(Me, New RibbonListEventArgs(item))

    ' Only the first item added is selected automatically. The field is set directly, so the
    ' _ignore check in the setter is bypassed.
    If _items.Count = 1 Then
      _selectedItem = item
      OnChanged()
    End If
  End Sub

  Public Sub RemoveItem(value As Object)
    Dim item As RibbonListItem = Nothing
    Dim index As Integer
    For index = 0 To _items.Count - 1
      Dim current = _items(index)
      If current.DataValue.Equals(value) Then
        item = current
        Exit For
      End If
    Next

    If item Is Nothing Then Return

    _items.Remove(item)
    RaiseEvent ItemRemoved(Me, New RibbonListEventArgs(item))

    ' For example, removing c from [a,b,c,d] while c is selected selects b, and removing the
    ' selected a selects the new first item.
    If item.Equals(_selectedItem) Then
      If _items.Count = 0 Then
        _selectedItem = Nothing

      ElseIf index = 0 Then
        _selectedItem = _items(0)

      Else
        _selectedItem = _items(index - 1)

      End If

      OnChanged()
    End If
  End Sub

  Public Sub ClearItems()
    If Me.Items.Count > 0 Then
      Me._items.Clear()

      RaiseEvent ItemsCleared(Me, New EventArgs)

      If _selectedItem IsNot Nothing Then
        _selectedItem = Nothing
        OnChanged()
      End If
    End If
  End Sub

#End Region

#Region "Article 3"
  Public Event ItemAdded(sender As RibbonDropdownList, e As RibbonListEventArgs)

  Public Event ItemRemoved(sender As RibbonDropdownList, e As RibbonListEventArgs)

  Public Event ItemSelected(sender As RibbonDropdownList, e As RibbonListEventArgs)

  Public Event ItemsCleared(sender As RibbonDropdownList, e As EventArgs)

#End Region

#Region "Article 4"
  Private _update As Boolean
  Private _ignore As Boolean
  Private Sub OnChanged()
    ' Changes made between BeginUpdate and EndUpdate are not replayed when EndUpdate is called.
    If Not _ignore And Not _update Then
      _ignore = True
      RaiseEvent ItemSelected(Me, New RibbonListEventArgs(_selectedItem))
      _ignore = False
    End If
  End Sub

  Public Sub BeginUpdate()
    _update = True
  End Sub

  Public Sub EndUpdate()
    _update = False
  End Sub

#End Region


  End Class
End Namespace
