Namespace Ribbon

#Region "Ribbon Button"

  ''' <summary>
  ''' Provides the user a way to activate the particular process.
  ''' </summary>
  Public Class RibbonButton

    Inherits RibbonToolBase

#Region " Events declarations "

#Region " Events Delegates "

    Public Delegate Sub ImageChangedEventHandler(ByVal sender As RibbonButton, ByVal e As EventArgs)
    Public Delegate Sub MenuItemAddedEventHandler(ByVal sender As RibbonButton, ByVal e As RibbonMenuItemAddedEventArgs)
    Public Delegate Sub MenuItemRemovedEventHandler(ByVal sender As RibbonButton, ByVal e As RibbonMenuItemRemovedEventArgs)

#End Region

#End Region

#Region " Events "

    ''' <summary>
    ''' Raised whenever an image has been changed.
    ''' </summary>
    ''' <param name="sender">Ribbon button that changed bitmap.</param>
    ''' <param name="e">Standard event argument.</param>
    Public Event ImageChanged As ImageChangedEventHandler

    ''' <summary>
    ''' Raised whenever an item has been added to the button's context menu collection.
    ''' </summary>
    ''' <param name="sender">Owner of the collection that changed (ribbon button).</param>
    ''' <param name="e">Event arguments (RibbonMenuItemAddedEventArgs).</param>
    Public Event MenuItemAdded As MenuItemAddedEventHandler

    ''' <summary>
    ''' Raised whenever an item has been removed from the button's context menu collection.
    ''' </summary>
    ''' <param name="sender">Owner of the collection that changed (ribbon button).</param>
    ''' <param name="e">Event arguments (RibbonMenuItemRemovedEventArgs).</param>
    Public Event MenuItemRemoved As MenuItemRemovedEventHandler

#End Region

#Region " Class Properties "

#End Region

#Region " Object Properties "

    ''' <summary>
    ''' Size of the button.
    ''' </summary>
    Public Property ButtonSize As RibbonButtonSize

    ''' <summary>
    ''' Bitmap assigned to this button.
    ''' </summary>
    Public Property Image As Bitmap
      Get
        Return _Image
      End Get
      Set(ByVal Value As Bitmap)
        Dim imageChanged As Boolean
        ' Any set made while no image is stored raises ImageChanged, even when the new value is
        ' also Nothing.
        If _Image Is Nothing Then
          imageChanged = True
        ElseIf Not _Image.Equals(Value) Then
          imageChanged = True
        End If
        ' The field is stored before the event is raised, so handlers reading Image see the new
        ' bitmap.
        _Image = Value
        If imageChanged Then
          RaiseEvent ImageChanged(Me, New EventArgs)
        End If
      End Set
    End Property
    Private _Image As Bitmap


    ''' <summary>
    ''' Collection of assigned menu items.
    ''' </summary>
    Public ReadOnly Property MenuItems() As RibbonMenuItemCollection
      Get
        Return _MenuItems
      End Get
    End Property
    Private _MenuItems As RibbonMenuItemCollection

    ''' <summary>
    ''' Determines whether this button has any available menu items or not.
    ''' </summary>
    Public ReadOnly Property HasMenuItems() As Boolean
      Get
        ' This needs _MenuItems to be set by InitializeButton; before that it is Nothing and Count
        ' would fail.
        Return _MenuItems.Count > 0
      End Get
    End Property

    ''' <summary>
    ''' Determines whether menu items have any images attached to them.
    ''' </summary>
    Public ReadOnly Property MenuItemsHaveImages() As Boolean
      Get
        If Not HasMenuItems Then Return False

        ' The loop stops at the first item that has an image.
        For Each mnItem In _MenuItems
          If mnItem.Image IsNot Nothing Then
            Return True
          End If
        Next
        Return False
      End Get
    End Property

    ''' <summary>
    ''' Whether this button is splitted into button and drop-down arrow button.
    ''' </summary>
    Public Property SplitButton As Boolean

    ''' <summary>
    ''' Guid of the owner of this command.
    ''' </summary>
    Public Property OwnerGuid As Guid


    ''' <summary>
    ''' A collection of strings used to block menu items by name.
    ''' </summary>
    Public Property MenuItemBlockList As List(Of String)
      Get
        Return _MenuItemBlockList
      End Get
      Set(value As List(Of String))
        ' Nothing is replaced by an empty list, so the getter returns Nothing only before
        ' InitializeButton runs.
        If value Is Nothing Then
          _MenuItemBlockList = New List(Of String)
        Else
          ' The caller's list is kept, not copied, so later changes the caller makes to it also
          ' change this block list.
          _MenuItemBlockList = value
        End If
      End Set
    End Property
    Private _MenuItemBlockList As List(Of String)

    ''' <summary>
    ''' Additional caption for the menu items.
    ''' </summary>
    Public Property MenuItemsAdditionalCaption As String

#End Region

#Region " Class Variables "

#End Region

#Region " Class Sub-Routines "

    Public Sub New(ByVal key As String, ByVal caption As String, ByVal size As RibbonButtonSize, Optional ByVal isSplitButton As Boolean = False, Optional ByVal bmp As Bitmap = Nothing, Optional ByVal toolTipText As String = Nothing)
      MyBase.New(key, caption, toolTipText)
      InitializeButton(size, isSplitButton, bmp)
    End Sub

#End Region

#Region " Public Sub-Routines "

    ''' <summary>
    ''' Raise the MenuItemAdded event.
    ''' </summary>
    Friend Sub NotifyMenuItemAdded(ByVal item As RibbonMenuItem, ByVal index As Integer)

      RaiseEvent MenuItemAdded(Me, New RibbonMenuItemAddedEventArgs(item, index))

    End Sub

    ''' <summary>
    ''' Raise MenuItemRemoved event.
    ''' </summary>
    Friend Sub NotifyMenuItemRemoved(ByVal item As RibbonMenuItem)

      RaiseEvent MenuItemRemoved(Me, New RibbonMenuItemRemovedEventArgs(item))

    End Sub

#End Region

#Region " Private Sub-Routines "

    ''' <summary>
    ''' Initializes the button's settings and collections.
    ''' </summary>
    Private Sub InitializeButton(ByVal size As RibbonButtonSize, ByVal isSplitButton As Boolean, ByVal bmp As Bitmap)

      ButtonSize = size
      SplitButton = isSplitButton
      ' This goes through the Image property, and _Image is still Nothing here, so ImageChanged is
      ' always raised, even when bmp is Nothing.
      Image = bmp

      _MenuItems = New RibbonMenuItemCollection(Me)

      _MenuItemBlockList = New List(Of String)

    End Sub

#End Region

  End Class

#End Region

End Namespace
