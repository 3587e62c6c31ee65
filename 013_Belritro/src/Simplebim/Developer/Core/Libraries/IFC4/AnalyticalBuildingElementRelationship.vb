Namespace Simplebim.Developer.Core.Libraries.IFC4

    ''' <summary>
    ''' An ANALYTICALBUILDINGELEMENTRELATIONSHIP represents a relationship between two different ANALYTICALELEMENT
    ''' in the analytical model. 
    ''' EXAMPLE Beam represents analyticElementA and Column represents analyticElementB.
    ''' </summary>
    ''' <remarks>an assembly of two different analytical elements or a connection</remarks>
    Partial Public Class AnalyticalBuildingElementRelationship
        Inherits IfcRelationship


    End Class


End Namespace
