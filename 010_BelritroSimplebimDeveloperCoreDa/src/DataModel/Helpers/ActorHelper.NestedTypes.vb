' Holds nested geometry helper types: a polygon pairing its outer points with a list of inner
' loops, plus enums for axis directions, boolean operation kinds and clipping-plane check modes.
Namespace DataModel.Helpers
Partial Public NotInheritable Class ActorHelper

#Region "Geometric Helpers"

    Private Class PolygonWithLoops
        Friend Points As Object
        Friend InnerLoops As List(Of Double())

        Public Sub New(ByVal points As Double())
            Me.Points = points
            ' InnerLoops starts as an empty list rather than Nothing, so loops can be appended
            ' right after construction.
            InnerLoops = New List(Of Double())()
        End Sub
    End Class

    ''' <summary>
    ''' Even values are positive directions and odd values negative, and each axis takes one
    ''' consecutive pair.
    ''' </summary>
    Public Enum Axis As Integer
        XPositive = 0
        XNegative = 1
        YPositive = 2
        YNegative = 3
        ZPositive = 4
        ZNegative = 5
    End Enum

    Public Enum BooleanOperationType As Integer
        Union = 0
        Difference = 1
        InverseDifference = 2
        Intersection = 3
    End Enum

    Public Enum ClippingPlanesCheckType As Integer
        none = 0
        shortestXY = 1
        longestXY = 2
        XY = 3
        Z = 4
    End Enum

#End Region

End Class
End Namespace
