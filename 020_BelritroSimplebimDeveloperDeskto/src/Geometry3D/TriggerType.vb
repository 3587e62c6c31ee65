' Triggers for input and mode changes, numbered explicitly from 0 to 32; many names match
' I3DComponent events such as leftMouseButtonDown and mouseWheel, and several come in Start/End
' pairs like pickPointStart and pickPointEnd.
Namespace Geometry3D
Public Enum TriggerType As Integer
    leftMouseButtonDown = 0

    leftMouseButtonUp = 1

    mouseMove = 2

    leavePalette = 3

    dragAndDropEnded = 4

    pickPointStart = 5

    pickPointEnd = 6

    pickBBPointStart = 7

    contextMenu = 8

    hotTracked = 9

    areaSelection = 10

    leaveContextMenu = 11

    enterWindow = 12

    dragAndDropLeave = 13

    dragAndDropEnter = 14

    esc = 15

    navige = 16

    pickPointsStart = 17

    pickPointsEnd = 18

    pickClippingPlaneStart = 19

    pickClippingPlaneEnd = 20

    measurementStart = 21

    measurementEnd = 22

    editClippingPlanesStart = 23

    editClippingPlanesEnd = 24

    rightMouseButtonDown = 25

    rightMouseButtonUp = 26

    middleMouseButtonDown = 27

    middleMouseButtonUp = 28

    quickSelectOpen = 29

    mouseWheel = 30

    measurementCreated = 31

    ''' <summary>
    ''' doNothing is the highest value, 32, so new triggers added after it leave every earlier
    ''' number unchanged.
    ''' </summary>
    doNothing = 32
End Enum
End Namespace
