' Stand-in for the control vendor's list view (Infragistics.Win.UltraWinListView) on ListView.
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinListView
    Public Enum UltraListViewStyle
        Details
        List
        Icons
        Tiles
        Thumbnails
    End Enum
    Public Enum Sorting
        None
        Ascending
        Descending
    End Enum

    Public Class UltraListViewItem
        Inherits ListViewItem
        Public Sub New(key As String, value As Object)
            MyBase.New(Convert.ToString(value))
            Name = key
            Me.Value = value
        End Sub
        Public Property Key As String
            Get
                Return Name
            End Get
            Set(v As String)
                Name = v
            End Set
        End Property
        Public Property Value As Object
        ''' <summary>
        ''' Item Appearance is only stored and never reaches the drawn item, whereas the vendor's
        ''' item Appearance changes how the item looks.
        ''' </summary>
        Public Property Appearance As New Appearance
        Public ReadOnly Property Control As UltraListView
            Get
                Return TryCast(ListView, UltraListView)
            End Get
        End Property
    End Class

    Public Class UltraListViewItemsCollection
        Implements IEnumerable(Of UltraListViewItem)
        Private ReadOnly _items As ListView.ListViewItemCollection
        Friend Sub New(items As ListView.ListViewItemCollection)
            _items = items
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(index As Integer) As UltraListViewItem
            Get
                Return DirectCast(_items(index), UltraListViewItem)
            End Get
        End Property
        Default Public ReadOnly Property Item(key As String) As UltraListViewItem
            Get
                Return DirectCast(_items(key), UltraListViewItem)
            End Get
        End Property
        Public Function Exists(key As String) As Boolean
            Return _items.ContainsKey(key)
        End Function
        Public Function Add(key As String, value As Object) As UltraListViewItem
            Return Add(New UltraListViewItem(key, value))
        End Function
        Public Function Add(item As UltraListViewItem) As UltraListViewItem
            _items.Add(item)
            Return item
        End Function
        Public Sub AddRange(items As UltraListViewItem())
            _items.AddRange(items)
        End Sub
        Public Sub Remove(item As UltraListViewItem)
            _items.Remove(item)
        End Sub
        Public Sub Clear()
            _items.Clear()
        End Sub
        Public Function GetEnumerator() As IEnumerator(Of UltraListViewItem) Implements IEnumerable(Of UltraListViewItem).GetEnumerator
            Return _items.Cast(Of UltraListViewItem).ToList().GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    ''' <summary>The items selected when it was taken; removing one deselects it.</summary>
    Public Class UltraListViewSelectedItemsCollection
        Implements IEnumerable(Of UltraListViewItem)
        Private ReadOnly _items As List(Of UltraListViewItem)
        Friend Sub New(view As ListView)
            _items = view.SelectedItems.Cast(Of UltraListViewItem).ToList()
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(index As Integer) As UltraListViewItem
            Get
                Return _items(index)
            End Get
        End Property
        Public Sub Remove(item As UltraListViewItem)
            item.Selected = False
            _items.Remove(item)
        End Sub
        Public Sub Clear()
            For Each i In _items
                i.Selected = False
            Next
            _items.Clear()
        End Sub
        Public Function GetEnumerator() As IEnumerator(Of UltraListViewItem) Implements IEnumerable(Of UltraListViewItem).GetEnumerator
            Return _items.ToList().GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class UltraListViewMainColumn
        Private ReadOnly _view As ListView
        Friend Sub New(view As ListView)
            _view = view
        End Sub
        Public Property Text As String
        Public Property Sorting As Sorting
            Get
                Return CType(_view.Sorting, Sorting)
            End Get
            Set(v As Sorting)
                _view.Sorting = CType(v, SortOrder)
            End Set
        End Property
    End Class

    Public Class UltraListViewItemSettings
        Public Property AllowEdit As DefaultableBoolean
        Public Property Appearance As New Appearance
    End Class

    Public Class UltraListViewListSettings
        Public Property ImageSize As Size
        Public Property MultiColumn As Boolean = True
        Public Property ColumnWidth As Integer
    End Class

    Public Class UltraListView
        Inherits ListView
        Implements ISupportInitialize
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
        Public Sub New()
            Items = New UltraListViewItemsCollection(MyBase.Items)
            MainColumn = New UltraListViewMainColumn(Me)
            HideSelection = False
            MyBase.View = System.Windows.Forms.View.List
        End Sub
        Public Shadows ReadOnly Property Items As UltraListViewItemsCollection
        Public ReadOnly Property MainColumn As UltraListViewMainColumn
        ''' <summary>
        ''' ItemSettings and ViewSettingsList are only stored in this stub, and none of their values
        ''' reaches the list, whereas the vendor's list view applies them.
        ''' </summary>
        Public ReadOnly Property ItemSettings As New UltraListViewItemSettings
        Public ReadOnly Property ViewSettingsList As New UltraListViewListSettings
        Public Property Appearance As New Appearance
        Public Property UseAppStyling As Boolean = True
        Public Property StyleSetName As String
        Public Shadows ReadOnly Property SelectedItems As UltraListViewSelectedItemsCollection
            Get
                ' Each read builds a new snapshot of the selection, so a collection already taken
                ' does not change when the selection changes later, unlike the vendor's
                ' SelectedItems, which the control keeps current.
                Return New UltraListViewSelectedItemsCollection(Me)
            End Get
        End Property
        Public Shadows Property View As UltraListViewStyle
            Get
                ' Thumbnails is shown as large icons and reads back as Icons, unlike the vendor
                ' control, whose View returns the style that was set.
                Return If(MyBase.View = System.Windows.Forms.View.Details, UltraListViewStyle.Details, If(MyBase.View = System.Windows.Forms.View.List, UltraListViewStyle.List, If(MyBase.View = System.Windows.Forms.View.Tile, UltraListViewStyle.Tiles, UltraListViewStyle.Icons)))
            End Get
            Set(v As UltraListViewStyle)
                MyBase.View = If(v = UltraListViewStyle.Details, System.Windows.Forms.View.Details, If(v = UltraListViewStyle.List, System.Windows.Forms.View.List, If(v = UltraListViewStyle.Tiles, System.Windows.Forms.View.Tile, System.Windows.Forms.View.LargeIcon)))
            End Set
        End Property
    End Class
End Namespace
