Namespace Ribbon

    ''' <summary>
    ''' A ribbon tab identified by the key handed to RibbonItemBase, holding a caption, a visibility
    ''' flag and its own collection of groups.
    ''' </summary>
    Public Class RibbonTab
        Inherits RibbonItemBase


#Region "Private Fields"

        Private myCaption As String
        Private myVisible As Boolean
        ''' <summary>
        ''' Assigned once in the constructor and never replaced, so every read of Groups returns the
        ''' same collection instance.
        ''' </summary>
        Private myRibbonGroupCollection As RibbonGroupCollection

#End Region

        Public Sub New(ByVal key As String)
            MyBase.New(key)
            myRibbonGroupCollection = New RibbonGroupCollection
        End Sub

#Region "Public Properties"

        Public Property Caption() As String
            Get
                Return myCaption
            End Get
            Set(ByVal value As String)
                ' Changing the caption raises no notification, unlike Visible.
                myCaption = value
            End Set
        End Property

        ''' <summary>
        ''' The sender is typed as RibbonTab, so handlers can read the tab's new Visible value
        ''' without casting.
        ''' </summary>
        Public Delegate Sub VisibleChangedEventHandler(ByVal sender As RibbonTab, ByVal e As EventArgs)

        Public Event VisibleChanged As VisibleChangedEventHandler

        Public Property Visible() As Boolean
            Get
                Return myVisible
            End Get
            Set(ByVal value As Boolean)
                ' VisibleChanged fires only on an actual change; a new tab starts hidden because
                ' the field defaults to False.
                If myVisible = value Then Return
                myVisible = value
                ' The field is updated before raising, so handlers already see the new value.
                RaiseEvent VisibleChanged(Me, New EventArgs())
            End Set
        End Property

        ''' <summary>
        ''' Read-only: callers change groups through the returned collection, not by swapping it.
        ''' </summary>
        Public ReadOnly Property Groups() As RibbonGroupCollection
            Get
                Return myRibbonGroupCollection
            End Get
        End Property

#End Region

    End Class

End Namespace
