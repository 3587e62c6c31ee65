Namespace ElementKinds

    ''' <summary>
    ''' The kind an ElementModels.ElementBase is created with; written from its callers:
    ''' MaterialCollection passes HeaderByIfcBuildingElementType.
    ''' </summary>
    Friend Enum ElementKind
        HeaderByIfcBuildingElementType
    End Enum

End Namespace
