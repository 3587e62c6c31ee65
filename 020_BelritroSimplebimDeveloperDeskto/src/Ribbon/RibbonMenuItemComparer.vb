' Orders menu items by caption, ignoring case, so they can be passed to the collection's Sort.
Namespace Ribbon
Public Class RibbonMenuItemComparer
    Implements IComparer(Of RibbonMenuItem)

    Public Function Compare(ByVal x As RibbonMenuItem, ByVal y As RibbonMenuItem) As Integer Implements System.Collections.Generic.IComparer(Of RibbonMenuItem).Compare
        Return New CaseInsensitiveComparer().Compare(x.Caption, y.Caption)
    End Function

End Class
End Namespace
