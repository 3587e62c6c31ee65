' Supplies one ribbon tab and handles that tab's tool clicks by tool key.
Namespace Ribbon

    Public Interface IWithRibbonTab

        Function GetRibbonTab() As RibbonTab

        Sub RibbonToolClick(key As String)

    End Interface

End Namespace
