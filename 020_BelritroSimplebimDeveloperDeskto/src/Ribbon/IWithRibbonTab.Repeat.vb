Namespace Ribbon
''' <summary>Provides component with a ribbon tab.</summary>
Public Interface IWithRibbonTab

    ''' <summary>Get ribbon tab.</summary>
    Function GetRibbonTab() As RibbonTab

    ''' <summary>Handler for clicking a Ribbon key.</summary>
    Sub RibbonToolClick(key As String)

End Interface
End Namespace
