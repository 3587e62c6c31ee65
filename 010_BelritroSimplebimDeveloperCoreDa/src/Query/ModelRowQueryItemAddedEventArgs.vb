Imports System.Runtime.CompilerServices

Namespace Query
    ''' <summary>
    ''' Contains the information for the QueryItemAdded and QueryItemRemoved events in the ModelRowQueryItems class.
    ''' </summary>
    Public Class ModelRowQueryItemAddedEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' Creates a new ModelRowQueryItemAddedEventArgs objects based on the specified item object.
        ''' </summary>
        ''' <param name="item">The item object.</param>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Sub New(ByVal item As QueryItemBase)
            ' The item is stored as given with no check, so Item returns Nothing if Nothing was
            ' passed.
            Me._item = item
        End Sub

        ''' <summary>
        ''' The item that is added or removed.
        ''' </summary>
        Dim _item As QueryItemBase

        ''' <summary>
        ''' Gets the added or removed item.
        ''' </summary>
        Public ReadOnly Property Item As QueryItemBase
            <MethodImpl(MethodImplOptions.NoInlining)>
            Get
                Return Me._item
            End Get
        End Property

    End Class
End Namespace
