' Display styles with explicit values, so the numbers 0 to 4 stay fixed if members are reordered.
Namespace Geometry3D
    Public Enum RepresentationStyleType
        NotDefined = 0
        Selection = 1
        Ghost = 2
        HedgeHog = 3
        Reveal = 4
    End Enum
End Namespace
