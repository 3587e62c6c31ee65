Namespace BoundedPrismModel

    ''' <summary>
    ''' Defines types of bounding elements.
    ''' </summary>
    Public Enum BoundingElementType
        ''' <summary>
        ''' Virtual has the value 0, the default of an unset value; members are numbered by
        ''' position.
        ''' </summary>
        Virtual
        Wall
        Slab
        Window
        Door
        Covering
        CurtainWall
        BuildingElementPart
        Plate
        Member
        OpeningElement
        Roof
        Other
    End Enum

End Namespace
