' Supplies several ribbon tabs, so each tool click carries the tab key and the tool key.
Namespace Ribbon

    Public Interface IWithRibbonTabs

        Function GetRibbonTabs() As List(Of RibbonTab)

        Sub RibbonTabClick(key As String)

        Sub RibbonToolClick(tabKey As String, toolKey As String)

    End Interface

End Namespace
