Namespace ElementKinds

    ''' <summary>
    ''' The kind an ElementModels.ElementBase is created with; written from its callers (issue 21):
    ''' MaterialCollection passes HeaderByIfcBuildingElementType.
    ''' </summary>
    Friend Enum ElementKind
        HeaderByIfcBuildingElementType
    End Enum

End Namespace
