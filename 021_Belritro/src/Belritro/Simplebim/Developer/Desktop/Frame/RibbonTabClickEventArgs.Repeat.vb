' Carries the key of a clicked ribbon tab as read-only event data that only code in the same
' assembly can construct.
Namespace Belritro.simplebim.Developer.Desktop.Frame
Public Class RibbonTabClickEventArgs
    Inherits EventArgs

    Friend Sub New(ByVal tabKey As String)
        MyBase.New()
        m_tabKey = tabKey
    End Sub
    Private m_tabKey As String
    Public ReadOnly Property TabKey As String
        Get
            Return m_tabKey
        End Get
    End Property
End Class
End Namespace
