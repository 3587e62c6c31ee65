Namespace Ribbon

#Region "Ribbon tool menu items"

    ''' <summary>
    ''' Menu item - On a ribbon button, you can specify dropdown items when the button is clicked. 
    ''' This is based on a UIButton.Popup with UIMenuItem.
    ''' </summary>
    <DebuggerDisplay("Caption = {Caption}")>
    Public Class RibbonMenuItem
        Inherits RibbonToolBase

        Private _isLabelValue As Boolean
        Private _imageValue As Bitmap
        Private _menuItemsValue As RibbonMenuItemCollection

        Public Sub New(key As String, caption As String, isLabel As Boolean, Optional image As Bitmap = Nothing, Optional toolTipText As String = Nothing)
            MyBase.New(key, caption, toolTipText)
            Initialize(isLabel, image)
        End Sub

        Public Sub New(key As String, caption As String, isLabel As Boolean, toolTipText As String)
            Me.New(key, caption, isLabel, Nothing, toolTipText)
        End Sub

        ''' <summary>
        ''' Initializes the menu item
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub Initialize(isLabel As Boolean, image As Bitmap)

            _isLabelValue = isLabel
            _imageValue = image
            ' Each menu item gets its own sub-item collection, built with a reference to this
            ' item.
            _menuItemsValue = New RibbonMenuItemCollection(Me)

        End Sub

        ''' <summary>
        ''' Indicates the menu is a label only menu item. IsLabel tools cannot be clicked. A label is blocked out and separated from the rest of the menu items.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property IsLabel As Boolean
            Get
                Return _isLabelValue
            End Get
        End Property

        ''' <summary>
        ''' Image displayed in the row before the menu item code text.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks>The image is only displayed if one or more ribbon menu items has an image.</remarks>
        Public ReadOnly Property Image As Bitmap
            Get
                Return _imageValue
            End Get
        End Property

        Public ReadOnly Property MenuItems As RibbonMenuItemCollection
            Get
                Return _menuItemsValue
            End Get
        End Property

        Public ReadOnly Property HasMenuItems As Boolean
            Get
                Return (Me.MenuItems.Count > 0)
            End Get
        End Property

        Public ReadOnly Property MenuItemsHaveImages As Boolean
            Get
                ' Only direct sub-items are checked. The check stops at the first image found,
                ' which is enough to decide whether the image column is shown.
                If HasMenuItems Then
                    For Each rmi As RibbonMenuItem In Me.MenuItems
                        If rmi.Image IsNot Nothing Then Return True
                    Next
                    Return False
                Else
                    Return False
                End If
            End Get
        End Property

        Public Function GetAsRibbonButton() As RibbonButton
            ' Only Key, Caption and Image carry over. Sub-items, IsLabel and Tag are not part of
            ' the returned button.
            Return New RibbonButton(Me.Key, Me.Caption, RibbonButtonSize.Small, False, Me.Image)
        End Function

        Public Sub SortMenuItems()
            Me.MenuItems.Sort(New RibbonMenuItemComparer)
        End Sub

    End Class

    ''' <summary>
    ''' Event data for a newly added menu item, with the position at which it was added.
    ''' </summary>
    Public Class RibbonMenuItemAddedEventArgs
        Inherits EventArgs

        Friend Sub New(item As RibbonMenuItem, index As Integer)

            Me.Item = item
            Me.Index = index

        End Sub

        Public ReadOnly Property Item As RibbonMenuItem

        Public ReadOnly Property Index As Integer

    End Class

#End Region

End Namespace
