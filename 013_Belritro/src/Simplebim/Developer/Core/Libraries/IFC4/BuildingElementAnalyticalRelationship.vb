Namespace Simplebim.Developer.Core.Libraries.IFC4

    ''' <summary>
    '''  An BuildingElementAnalyticalRelationship represents relationship between a building element and one or more analytical items
    ''' </summary>
    ''' <remarks>a wall and an analytical model of this wall</remarks>
    Partial Public Class BuildingElementAnalyticalRelationship
        Inherits IfcRelationship

    End Class

End Namespace
