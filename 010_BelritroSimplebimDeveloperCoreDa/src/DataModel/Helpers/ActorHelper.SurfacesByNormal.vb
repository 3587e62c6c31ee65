' Finds an actor's surfaces whose vertex normals match a set of search normals, either exactly or
' per axis within tolerances, and sets up a geometry kernel boolean operation between two objects.
' Surfaces come only from mSurfaceSearchActor, which must be set before any search runs.
' GetSurfacesByNormal wraps one normal in a dictionary and hands it to GetSurfacesByNormals, which
' calls AreNormalsEqual whenever tolerances are supplied. Both boolean helpers build a kernel
' instance from two object handles and an operation type. TryGetBooleanOperationGeometry reads
' results from the instance and then removes it, while TryCreateBooleanOperation returns the
' instance to its caller.
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports System.Runtime.InteropServices
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.Math

Namespace DataModel.Helpers

    Partial Public NotInheritable Class ActorHelper

        ''' <summary>
        ''' GetSurfacesByNormals reads its surfaces only from this actor, so it must reference an
        ''' actor before any search is made.
        ''' </summary>
        Private mSurfaceSearchActor As Actor3D

#Region " Properties"

        ''' <summary>
        ''' Checks that the chosen component of the normal has the axis's sign and a magnitude no
        ''' larger than tolerance, which makes it a near-zero test. For example, with tolerance 0.01
        ''' and Axis.XPositive, Xn = 0.005 passes but Xn = 0.9 fails.
        ''' </summary>
        Private Function IsNormalWithinAxisTolerance(axisValue As Axis, tolerance As Double, normal As VertexNormal3D) As Boolean
            Select Case axisValue
                Case Axis.XPositive
                    ' A zero component passes for both the positive and the negative variant of an
                    ' axis.
                    Return normal.Xn >= 0 AndAlso System.Math.Abs(normal.Xn) <= tolerance
                Case Axis.XNegative
                    Return normal.Xn <= 0 AndAlso System.Math.Abs(normal.Xn) <= tolerance
                Case Axis.YPositive
                    Return normal.Yn >= 0 AndAlso System.Math.Abs(normal.Yn) <= tolerance
                Case Axis.YNegative
                    Return normal.Yn <= 0 AndAlso System.Math.Abs(normal.Yn) <= tolerance
                Case Axis.ZPositive
                    Return normal.Zn >= 0 AndAlso System.Math.Abs(normal.Zn) <= tolerance
                Case Axis.ZNegative
                    Return normal.Zn <= 0 AndAlso System.Math.Abs(normal.Zn) <= tolerance
            End Select
            ' Reached when axisValue is none of the six listed axes.
            Return False
        End Function

        'Result of dictionary = VertexNormal, to any surface will be added this vertexnormal if as next key will be passed surface normal.
        'Output of this function are surfaces, whose contains normal (normal = first value in dictionary if as parameter multiply = false, else input is dictionary of normals)
        Private Function GetSurfacesByNormal(normal As VertexNormal3D, tolerances() As Double, firstNormalOnly As Boolean, includeHidden As Boolean, filter As String) _
            As List(Of Surface)
            ' Only the keys are read downstream, so the False value carries no meaning here.
            Dim normals As New Dictionary(Of VertexNormal3D, Boolean)
            normals.Add(normal, False)
            Return GetSurfacesByNormals(normals, tolerances, firstNormalOnly, includeHidden, filter)
        End Function

        ''' <summary>
        ''' Only the keys of normals are used. When tolerances is Nothing, a match is an exact key
        ''' lookup using the dictionary's own key comparison. Otherwise each search normal is
        ''' compared per axis by AreNormalsEqual, so tolerances must hold at least three entries.
        ''' </summary>
        Private Function GetSurfacesByNormals(normals As Dictionary(Of VertexNormal3D, Boolean), tolerances() As Double, firstNormalOnly As Boolean, includeHidden As Boolean, filter As String) _
            As List(Of Surface)
            Dim result As New List(Of Surface)
            ' The second argument is passed as True unconditionally; includeHidden and filter are
            ' forwarded unchanged.
            Dim surfaces As List(Of Surface) = mSurfaceSearchActor.GetSurfaces(includeHidden, True, filter)
            For Each surface As Surface In surfaces
                ' Each entry maps a distinct normal on the surface to a count object whose Count
                ' the all-normals branch checks.
                Dim surfaceNormals As Dictionary(Of VertexNormal3D, Surface.NormalCount) = surface.GetNormals
                If firstNormalOnly = False Then
                    Dim found As Boolean = False
                    If surfaceNormals.Count > 0 Then

                        For Each surfaceNormal As VertexNormal3D In surfaceNormals.Keys
                            ' Only normals with a Count above 2 are tested. A surface whose
                            ' normals all have a Count of 2 or less is never added, even if one of
                            ' them matches.
                            If surfaceNormals(surfaceNormal).Count > 2 Then
                                If tolerances Is Nothing Then
                                    ' This exact lookup ignores small floating-point differences;
                                    ' any difference at all makes the normals count as distinct.
                                    If normals.ContainsKey(surfaceNormal) = True Then
                                        found = True
                                    End If
                                Else
                                    For Each searchNormal As VertexNormal3D In normals.Keys
                                        If AreNormalsEqual(searchNormal, surfaceNormal, tolerances) = True Then
                                            found = True
                                            Exit For
                                        End If
                                    Next
                                End If
                                ' The first matching surface normal is enough to accept the
                                ' surface, so the remaining normals are not examined.
                                If found = True Then
                                    Exit For
                                End If
                            End If
                        Next
                    End If

                    If found = True Then
                        result.Add(surface)
                    End If
                Else
                    'first in normal
                    If surfaceNormals.Count = 0 Then
                        Continue For
                    End If
                    ' In this branch only the first entry the dictionary enumerates is compared,
                    ' and its Count is not checked.
                    Dim firstNormal As New VertexNormal3D
                    ' As in the branch above, a surface with no normals is skipped before First
                    ' is read.
                    firstNormal = surfaceNormals.First.Key

                    If tolerances Is Nothing Then
                        If normals.ContainsKey(firstNormal) = True Then
                            result.Add(surface)
                        End If
                    Else
                        For Each searchNormal As VertexNormal3D In normals.Keys
                            If AreNormalsEqual(searchNormal, firstNormal, tolerances) = True Then
                                ' Exit For keeps a surface from being added twice when more than
                                ' one search normal lies within tolerance of it.
                                result.Add(surface)
                                Exit For
                            End If
                        Next
                    End If
                End If
            Next
            ' Surfaces keep the order GetSurfaces returned them in, and each appears at most once.
            Return result
        End Function

        'compares two normals tolerance in coordinate system must equal or smaller than tolerance
        Private Function AreNormalsEqual(first As VertexNormal3D, second As VertexNormal3D, tolerances() As Double) As Boolean
            ' tolerances(0), (1) and (2) apply to X, Y and Z respectively. For example, (0, 0, 1)
            ' and (0.01, 0, 0.999) with all tolerances at 0.02 give differences of 0.01, 0 and
            ' 0.001, so the result is True.
            If System.Math.Abs(first.Xn - second.Xn) <= tolerances(0) = True Then
                If System.Math.Abs(first.Yn - second.Yn) <= tolerances(1) = True Then
                    If System.Math.Abs(first.Zn - second.Zn) <= tolerances(2) = True Then
                        Return True
                    End If
                End If
            End If
            Return False
        End Function


        'compares two normals, difference in each coordinate must be greater than tolerance and not greater than 1
        Private Function AreNormalsOutsideTolerance(first As VertexNormal3D, second As VertexNormal3D, tolerances() As Double) As Boolean

            ' Every component must differ by more than its tolerance, so one close component is
            ' enough to give False. For example, (1, 0, 0) against (0, 1, 0) gives differences of
            ' 1, 1 and 0, and the Z difference fails the check.
            If System.Math.Abs(first.Xn - second.Xn) <= 1 AndAlso System.Math.Abs(first.Xn - second.Xn) > tolerances(0) = True Then
                If System.Math.Abs(first.Yn - second.Yn) <= 1 AndAlso System.Math.Abs(first.Yn - second.Yn) > tolerances(1) = True Then
                    If System.Math.Abs(first.Zn - second.Zn) <= 1 AndAlso System.Math.Abs(first.Zn - second.Zn) > tolerances(2) = True Then
                        Return True
                    End If
                End If
            End If
            Return False
        End Function

#End Region

        Private Shared Function TryGetBooleanOperationGeometry(model As Long, firstObject As Long, secondObject As Long, operationType As BooleanOperationType,
                                                               getGeometry As Boolean, getVolume As Boolean, getArea As Boolean,
                                                               ByRef volume As Double, ByRef area As Double,
                                                               ByRef indexCount As Integer, ByRef vertexCount As Integer, ByRef lineCount As Integer,
                                                               ByRef vertices() As Double, ByRef triangleIndices() As Integer, ByRef lineIndices() As Integer) As Boolean
            ' The class and three property handles are looked up by name in model, and the new
            ' instance is created from that class.
            Dim classId As Long = GeometryKernel.GetClassByName(model, "")
            Dim firstProperty As Long = GeometryKernel.GetPropertyByName(model, "")
            Dim secondProperty As Long = GeometryKernel.GetPropertyByName(model, "")
            Dim typeProperty As Long = GeometryKernel.GetPropertyByName(model, "")
            Dim instanceName As String = String.Empty
            Dim instance As Long = GeometryKernel.CreateInstance(classId, instanceName)

            ' Each operand is passed to the kernel as a one-element array with a count of 1.
            Dim firstObjects As Long() = New Long(0) {}
            firstObjects(0) = firstObject
            Dim secondObjects As Long() = New Long(0) {}
            secondObjects(0) = secondObject

            GeometryKernel.SetObjectTypeProperty(instance, firstProperty, firstObjects, 1)
            GeometryKernel.SetObjectTypeProperty(instance, secondProperty, secondObjects, 1)
            GeometryKernel.SetDataTypeProperty(instance, typeProperty, CLng(operationType), 1)

            ' When getGeometry is False, vertices, index arrays and counts are left exactly as the
            ' caller passed them. The same holds for area and volume when their flags are off.
            If getGeometry = True Then
                Dim vertexArray() As Double = Nothing
                Dim triangleArray() As Integer = Nothing
                Dim lineArray() As Integer = Nothing
                Dim pointArray() As Integer = Nothing
                Dim vertexTotal As Integer = 0
                Dim indexTotal As Integer = 0
                Dim lineTotal As Integer = 0
                Dim pointTotal As Integer = 0

                ' The point array and point count are fetched but never copied to any output.
                If TryGetGeometryArraysForOwlInstance(model, instance, True, vertexTotal, indexTotal, lineTotal, pointTotal, vertexArray, triangleArray, lineArray, pointArray) = False Then
                    ' This early exit returns before the area and volume steps.
                    Return False
                End If

                vertexCount = vertexTotal
                indexCount = indexTotal
                lineCount = lineTotal
                vertices = vertexArray
                triangleIndices = triangleArray
                lineIndices = lineArray
            End If

            If getArea = True Then
                ' Area and volume are read from the instance before it is passed to
                ' RemoveInstance below.
                area = GeometryKernel.GetArea(instance, IntPtr.Zero, IntPtr.Zero)
            End If
            If getVolume = True Then
                ' Both area and volume are requested with null pointers for the two extra
                ' arguments.
                volume = GeometryKernel.GetVolume(instance, IntPtr.Zero, IntPtr.Zero)
            End If

            ' A zero handle is treated as having no instance to remove.
            If instance <> 0 Then
                RemoveInstance(instance)
            End If
            Return True
        End Function

        ''' <summary>
        ''' Builds the same operation as TryGetBooleanOperationGeometry but does not remove it. On
        ''' success the instance is handed to the caller through instance.
        ''' </summary>
        Private Shared Function TryCreateBooleanOperation(model As Long, firstObject As Long, secondObject As Long, operationType As BooleanOperationType, ByRef instance As Long) As Boolean
            Dim classId As Long = GeometryKernel.GetClassByName(model, "")
            Dim firstProperty As Long = GeometryKernel.GetPropertyByName(model, "")
            Dim secondProperty As Long = GeometryKernel.GetPropertyByName(model, "")
            Dim typeProperty As Long = GeometryKernel.GetPropertyByName(model, "")
            Dim instanceName As String = String.Empty
            Dim newInstance As Long = GeometryKernel.CreateInstance(classId, instanceName)

            Dim firstObjects As Long() = New Long(0) {}
            firstObjects(0) = firstObject
            Dim secondObjects As Long() = New Long(0) {}
            secondObjects(0) = secondObject

            GeometryKernel.SetObjectTypeProperty(newInstance, firstProperty, firstObjects, 1)
            GeometryKernel.SetObjectTypeProperty(newInstance, secondProperty, secondObjects, 1)
            GeometryKernel.SetDataTypeProperty(newInstance, typeProperty, CLng(operationType), 1)

            ' The properties are set before this check, so when creation fails they are set
            ' against a zero handle. In that case instance keeps the value the caller passed in.
            If newInstance = 0 Then
                Return False
            End If

            instance = newInstance
            Return True
        End Function


    End Class

End Namespace
