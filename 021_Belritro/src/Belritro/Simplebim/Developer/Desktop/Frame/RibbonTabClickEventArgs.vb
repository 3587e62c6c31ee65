Namespace Belritro.Simplebim.Developer.Desktop.Frame
''' <summary>
''' Provides data for ribbon tab click events.
''' </summary>
Public Class RibbonTabClickEventArgs
    Inherits System.EventArgs
    ''' <summary>
    ''' Friend, so only this assembly creates these; the key is stored unchecked and never changes.
    ''' </summary>
    Friend Sub New(ByVal tabKey As String)
        _tabKey = tabKey
    End Sub

    ''' <summary>
    ''' Gets the key for the tab that was clicked.
    ''' </summary>
    Public ReadOnly Property TabKey() As String
        Get
            Return _tabKey
        End Get
    End Property
    Private _tabKey As String
End Class
End Namespace
