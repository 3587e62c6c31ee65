' Interaction states as explicit Integer values 0 to 14; NotDefined is 0, so an unset StatusType
' variable reads as NotDefined.
Namespace Geometry3D
Public Enum StatusType As Integer
    NotDefined = 0

    PickPoint = 1

    PickActor = 2

    PickBIMBANGPOINT = 3

    DoDragAndDrop = 4

    ContextMenu = 5

    Navigate = 6

    AreaSelection = 7

    PickPoints = 8

    PickClippingPlanes = 9

    Measurement = 10

    EditClippingPlanes = 11

    RightDown = 12

    RightDownDoNothing = 13

    QuickSelectOpen = 14
End Enum
End Namespace
