Namespace Simplebim.Developer.Core.Libraries.IFC4
    ''' <summary>
    ''' ***Attributes***
    ''' ==============
    ''' Attribute: analyticBuildingElementRelationships
    ''' ANALYTICALELEMENT is represented in the analytical model by a LINE, SURFACE or a VOLUME without physical representation,
    ''' just connections. 
    ''' EXAMPLE
    ''' ANALYTICALELEMENT represents wall, slab, column, beam. A node or a support condition or a load or a connection element. 
    ''' A single slab without supports is an element with the physical representation. 
    ''' If two identical slabs are used as an approach slab, then these two slabs might be not modelled in separately, 
    ''' but as one analytical model. Then, the analytical model is related with two IFCSLAB.
    ''' </summary>
    ''' <remarks>one wall, one slab, one column, one beam</remarks>
    Partial Public MustInherit Class AnalyticalElement
        Inherits IfcProduct

    End Class
End Namespace
