' Carries the menu item that a removal event reports, set once when built and only read
' afterwards.
Namespace Ribbon
Public Class RibbonMenuItemRemovedEventArgs
    Inherits System.EventArgs

    Private m_Item As RibbonMenuItem

    Friend Sub New(ByVal item As RibbonMenuItem)
        m_Item = item
    End Sub

    Public ReadOnly Property Item() As RibbonMenuItem
        Get
            Return m_Item
        End Get
    End Property

End Class
End Namespace
