' Represents one mapped shape instance, identified by its line number, with three scale factors
' and seven coordinate arrays for origin and target placement. Equals_internal supports two
' strengths of comparison. With checkEverything off, only the line numbers are compared. The full
' check also compares the scales and then each array exactly through ArraysEqual. Equals always
' uses the full check, while GetHashCode takes its value from Shape.
Namespace Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex
Public Class ShapeMappedItem
    Inherits Shape
    Dim instanceLineNumber As Int64
    Dim originLocation As Double()
    Dim originAxis As Double()
    Dim originRefDirection As Double()
    Dim targetAxis1 As Double()
    Dim targetAxis2 As Double()
    Dim targetAxis3 As Double()
    Dim targetOrigin As Double()
    Public Property Scale As Double
    Public Property Scale2 As Double
    Public Property Scale3 As Double

    ''' <summary>
    ''' The arrays are stored as the same references the caller passed, so later changes the caller
    ''' makes to those arrays show up in comparisons.
    ''' </summary>
    Public Sub New(lineNumber As Int64, scale As Double, scale2 As Double, scale3 As Double, originLocation As Double(), originAxis As Double(), originRefDirection As Double(), targetOrigin As Double(), targetAxis1 As Double(), targetAxis2 As Double(), targetAxis3 As Double())
        MyBase.New(lineNumber)
        ' Kept alongside the value given to Shape because Equals_internal compares this field
        ' directly.
        instanceLineNumber = lineNumber
        Me.Scale = scale
        Me.Scale2 = scale2
        Me.Scale3 = scale3
        Me.originLocation = originLocation
        Me.originAxis = originAxis
        Me.originRefDirection = originRefDirection
        Me.targetOrigin = targetOrigin
        Me.targetAxis1 = targetAxis1
        Me.targetAxis2 = targetAxis2
        Me.targetAxis3 = targetAxis3
    End Sub

    ''' <summary>
    ''' The first mismatch returns False, and the line number is always checked first.
    ''' SimilarMappedItem calls this with checkEverything False for single-shape groups, and in that
    ''' case two instances with the same line number match whatever their scales or placement.
    ''' </summary>
    Public Overrides Function Equals_internal(obj As Object, checkEverything As Boolean) As Boolean
        If obj Is Nothing Then
            Return False
        ElseIf Not (TypeOf obj Is ShapeMappedItem) Then
            Return False
        Else
            Dim o As ShapeMappedItem = DirectCast(obj, ShapeMappedItem)

            If Me.instanceLineNumber <> o.instanceLineNumber Then
                Return False
            End If

            ' For a full check, the three scales are compared first, then originLocation,
            ' originAxis, originRefDirection, the three target axes and finally targetOrigin.
            If checkEverything Then
#Region "instancing attributes"

                ' The comparisons are exact with no tolerance, so a scale of 1.0 does not match
                ' 1.0000001.
                If Me.Scale <> o.Scale Then
                    Return False
                End If
                If Me.Scale2 <> o.Scale2 Then
                    Return False
                End If
                If Me.Scale3 <> o.Scale3 Then
                    Return False
                End If
#End Region

                'placement transformations
                If Not Me.ArraysEqual(originLocation, o.originLocation) Then
                    Return False
                Else
                    If Not Me.ArraysEqual(originAxis, o.originAxis) Then
                        Return False
                    Else
                        If Not Me.ArraysEqual(originRefDirection, o.originRefDirection) Then
                            Return False
                        Else
                            If Not Me.ArraysEqual(targetAxis1, o.targetAxis1) Then
                                Return False
                            Else
                                If Not Me.ArraysEqual(targetAxis2, o.targetAxis2) Then
                                    Return False
                                Else
                                    If Not Me.ArraysEqual(targetAxis3, o.targetAxis3) Then
                                        Return False
                                    Else
                                        If Not Me.ArraysEqual(targetOrigin, o.targetOrigin) Then
                                            Return False
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

            End If

            Return True
        End If
    End Function
    ''' <summary>
    ''' Two arrays match when both are Nothing, or when both have the same length and equal
    ''' values. Values must match exactly.
    ''' </summary>
    Public Function ArraysEqual(array1 As Double(), array2 As Double()) As Boolean
        ' The same reference, including both Nothing, matches without reading any elements.
        If array1 Is array2 Then Return True
        If array1 Is Nothing OrElse array2 Is Nothing Then Return False
        If array1.Length <> array2.Length Then Return False
        Dim tt As Int32 = 0
        ' Walks indexes 0 to Length - 1. For example, {0.0, 1.0} against {0.0, 1.5} returns False
        ' at tt = 1.
        While tt <= array1.Length - 1
            If Not array1(tt) = array2(tt) Then
                Return False
            End If
            tt += 1
        End While
        Return True
    End Function
    ''' <summary>
    ''' Defers to Shape, and none of the fields compared in Equals_internal are mixed in here.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode
    End Function
    ''' <summary>
    ''' Always the full comparison, scales and placement arrays included.
    ''' </summary>
    Public Overloads Overrides Function Equals(obj As Object) As Boolean
        Return Me.Equals_internal(obj, True)
    End Function
End Class

End Namespace
