' Builds placement matrices and gathers product geometry from entity graphs read through
' ListAccessor, looking up every attribute and type name through StringTable. BuildMatrix
' assembles a 4x4 matrix from a placement's location and two direction vectors, then combines it
' with the parent placement's matrix. It converts the translation between length units only for a
' placement with no parent. ReadGeometry walks a product's shape representations, sorts each one
' into an outer or inner ExportState, and fills that state with ProfileData for one item type and
' Measure objects for most others. The shared unit fields must hold their values before
' BuildMatrix runs, and two small helpers test for one attribute and write one attribute across a
' list.
Imports System.Runtime.InteropServices
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.Math.[Double]
Imports Belritro.Simplebim.Developer.Core.Units
Imports Interop
Imports ArrayInterop
Imports ResourceStrings
Imports Options
Imports Profiles
Imports Measures

Namespace GeometryPipeline
Partial Friend Class Cubifier

    ''' <summary>
    ''' Units that translation values are converted from and to in BuildMatrix; they are shared by
    ''' all calls rather than passed in.
    ''' </summary>
    Private Shared SourceUnit As LengthUnit
    Private Shared TargetUnit As LengthUnit

    ''' <summary>
    ''' While this is False, the default for a Shared Boolean, BuildMatrix leaves translations in
    ''' the source unit.
    ''' </summary>
    Private Shared ConvertUnits As Boolean

    ''' <summary>
    ''' Rows 0 to 2 of the result hold the x, y and z axes, and row 3 holds the translation, which
    ''' is flattened index 12 to 14 of Get(). A placement with a parent is combined with the Matrix4
    ''' that BoxValue yields for that parent.
    ''' </summary>
    Private Shared Function BuildMatrix(ByVal placement As Long) As Matrix4

        Dim relativePlacement As Long = 0
        ' Without a relative placement there is nothing to place, so the identity is returned and
        ' the parent attribute is never read.
        If ListAccessor.GetAttribute(placement, StringTable.GetString(2828), 6, relativePlacement) = 0 Then
            Return New Matrix4(1, 0, 0, 0,
                               0, 1, 0, 0,
                               0, 0, 1, 0,
                               0, 0, 0, 1)
        End If

        Dim l As Long = 0

        ' These defaults apply when an attribute is absent: origin at zero, axis along +Z and
        ' reference direction along +X, which together give the identity rotation.
        Dim location() As Double = New Double(2) {}
        Dim axisDir() As Double = {0, 0, 1}
        Dim refDir() As Double = {1, 0, 0}

        If ListAccessor.GetAttribute(relativePlacement, StringTable.GetString(2866), 6, l) <> 0 Then
            Dim coordinates As Long = 0
            If ListAccessor.GetAttribute(l, StringTable.GetString(2886), 2, coordinates) <> 0 Then
                Dim n As Long = ListAccessor.GetCount(coordinates)
                ' Only as many components as the list holds are copied. A two-item coordinate list
                ' leaves location(2) at 0, so a 2D point lands in the Z=0 plane.
                For i As Integer = 0 To n - 1
                    Dim v As Double = 0.0
                    ListAccessor.GetRealItem(coordinates, i, 9, v)
                    location(i) = v
                Next
            End If
        End If

        Dim c As Long = 0
        If ListAccessor.GetAttribute(relativePlacement, StringTable.GetString(2912), 6, c) <> 0 Then
            Dim a As Long = 0
            If ListAccessor.GetAttribute(c, StringTable.GetString(2924), 2, a) <> 0 Then
                Dim n As Long = ListAccessor.GetCount(a)
                For i As Integer = 0 To n - 1
                    Dim v As Double = 0.0
                    ListAccessor.GetRealItem(a, i, 9, v)
                    axisDir(i) = v
                Next
            End If
        End If

        Dim r As Long = 0
        If ListAccessor.GetAttribute(relativePlacement, StringTable.GetString(2958), 6, r) <> 0 Then
            Dim b As Long = 0
            If ListAccessor.GetAttribute(r, StringTable.GetString(2924), 2, b) <> 0 Then
                Dim n As Long = ListAccessor.GetCount(b)
                For i As Integer = 0 To n - 1
                    Dim v As Double = 0.0
                    ListAccessor.GetRealItem(b, i, 9, v)
                    refDir(i) = v
                Next
            End If
        End If

        Dim xaxis As New Vector3(refDir(0), refDir(1), refDir(2))
        Dim zaxis As New Vector3(axisDir(0), axisDir(1), axisDir(2))
        ' Y is derived as Z cross X, which keeps the frame right-handed: with the defaults,
        ' (0,0,1) x (1,0,0) gives (0,1,0). The direction vectors are used exactly as read.
        Dim yaxis As Vector3 = zaxis.Cross(xaxis)

        Dim result As New Matrix4(xaxis.mX, xaxis.mY, xaxis.mZ, 0,
                                  yaxis.mX, yaxis.mY, yaxis.mZ, 0,
                                  zaxis.mX, zaxis.mY, zaxis.mZ, 0,
                                  location(0), location(1), location(2), 1)

        Dim parent As Long = 0
        ' On the parent path the unit conversion below is not applied, so only a placement with no
        ' parent has its translation converted.
        If ListAccessor.GetAttribute(placement, StringTable.GetString(2986), 6, parent) <> 0 Then
            Return CType(BoxValue(parent), Matrix4) * result
        Else
            ' Only the translation entries carry a length; the rotation entries are unitless and
            ' are left as they are.
            If ConvertUnits Then
                result.Get()(12) = UnitUtility.ConvertMeasureValue(result.Get()(12), SourceUnit, TargetUnit)
                result.Get()(13) = UnitUtility.ConvertMeasureValue(result.Get()(13), SourceUnit, TargetUnit)
                result.Get()(14) = UnitUtility.ConvertMeasureValue(result.Get()(14), SourceUnit, TargetUnit)
            End If
            Return result
        End If

    End Function


    ''' <summary>
    ''' Collects the geometry of product into outerCurve and innerCurve, creating each ExportState
    ''' only when a representation needs it, and returns True when either state ends up holding
    ''' items. hasRepresentation is cleared in two cases: the product has no representation
    ''' attribute, or nothing was collected and no skipped-type item was seen. The early returns on
    ''' ShouldSkip or on an unreadable profile leave it True.
    ''' </summary>
    Private Shared Function ReadGeometry(ByVal owner As Long, ByVal product As Long, ByRef outerCurve As ExportState, ByRef innerCurve As ExportState, ByVal fde As Boolean, ByRef hasRepresentation As Boolean) As Boolean

        Dim i As Long = 0
        Dim j As Long = 0
        Dim itemCount As Long = 0
        Dim typeName As String = String.Empty
        Dim definition As Long = 0

        Dim hasSkippedItem As Boolean = False
        hasRepresentation = True

        Dim representation As Long = 0

        If ListAccessor.GetAttribute(product, StringTable.GetString(3018), 6, representation) <> 0 Then

            ' This check runs only after the representation attribute is found, so a product
            ' without one reports hasRepresentation False instead of being skipped.
            If ShouldSkip(product) Then
                Return False
            End If

            Dim representations As Long = 0

            If ListAccessor.GetAttribute(representation, StringTable.GetString(3050), 2, representations) <> 0 Then

                Dim representationCount As Long = 0
                representationCount = ListAccessor.GetCount(representations)

                For i = 0 To representationCount - 1

                    Dim shapeRep As Long = 0
                    ListAccessor.GetInstanceItem(representations, i, 6, shapeRep)

                    ' Empty slots in the representation list are ignored.
                    If shapeRep = 0 Then
                        Continue For
                    End If

                    Dim useOuterCurve As Boolean = False

                    ' An affirmative result forces this representation into the outer state.
                    ' Otherwise IsExcludedSelection is still called with the same arguments, and
                    ' its return value is discarded.
                    If IsResultAffirmative(owner, shapeRep, fde) Then
                        useOuterCurve = True
                    Else
                        IsExcludedSelection(owner, shapeRep, fde)
                    End If

                    Dim items As Long

                    ' A representation without an items list adds nothing and creates no state.
                    If ListAccessor.GetAttribute(shapeRep, StringTable.GetString(3084), 2, items) = 0 Then
                        Continue For
                    End If

                    itemCount = 0
                    itemCount = ListAccessor.GetCount(items)

                    Dim isOuter As Boolean = False
                    Dim isInner As Boolean = False
                    Dim item As Long

                    ' This first pass only classifies. The first item that matches either test
                    ' decides the whole representation, and MatchesCategory is tried before
                    ' IsMatchingSection on each item.
                    For j = 0 To itemCount - 1
                        item = 0
                        ListAccessor.GetInstanceItem(items, j, 6, item)
                        If item <> 0 Then
                            If MatchesCategory(owner, item) Then
                                isOuter = True
                                Exit For
                            End If
                            If IsMatchingSection(owner, item) Then
                                isInner = True
                                Exit For
                            End If
                        End If
                    Next

                    ' After this block, the state the second pass adds to always exists. The outer
                    ' state exists whenever useOuterCurve is True, and useOuterCurve can stay
                    ' False only in the isInner branch, which creates the inner state.
                    If isOuter Then
                        useOuterCurve = True
                        If outerCurve Is Nothing Then
                            outerCurve = New ExportState
                        End If
                    ElseIf isInner Then
                        If innerCurve Is Nothing Then
                            innerCurve = New ExportState
                        End If
                        ' An inner match does not override an earlier affirmative result from
                        ' IsResultAffirmative; in that case the items still go to the outer state.
                        If useOuterCurve AndAlso outerCurve Is Nothing Then
                            outerCurve = New ExportState
                        End If
                    Else
                        useOuterCurve = True
                        If outerCurve Is Nothing Then
                            outerCurve = New ExportState
                        End If
                    End If

                    ' The second pass converts each item according to its type name, compared
                    ' case-insensitively.
                    For j = 0 To itemCount - 1

                        item = 0
                        ListAccessor.GetInstanceItem(items, j, 6, item)

                        If item = 0 Then
                            Continue For
                        End If

                        typeName = String.Empty
                        typeName = ArrayMarshal.ToManagedString(ListAccessor.GetTypeName(item))

                        ' Items of this type are read as a profile: the swept area must be one of
                        ' two recognised types, and each type is read with its own set of
                        ' dimensions and axes.
                        If typeName.Equals(StringTable.GetString(3098), StringComparison.OrdinalIgnoreCase) Then

                            Dim dimension1 As Double = 0
                            Dim dimension2 As Double = 0
                            Dim dimension3 As Double = 0
                            Dim location() As Double = New Double(2) {}
                            Dim axis() As Double = New Double(2) {}
                            Dim refDirection() As Double = New Double(2) {}
                            Dim profileAxis1() As Double = New Double(2) {}
                            Dim profileAxis2() As Double = New Double(2) {}
                            Dim profileAxis3() As Double = New Double(2) {}
                            Dim profileOrigin() As Double = New Double(2) {}

                            Dim sweptArea As Long = 0

                            If ListAccessor.GetAttribute(item, StringTable.GetString(3128), 6, sweptArea) = 0 Then
                                ' Returning here abandons the whole product. States already
                                ' created through the ByRef parameters keep whatever earlier
                                ' representations added to them.
                                ReportWarning(StringTable.GetString(3444))
                                Return False
                            End If

                            typeName = ArrayMarshal.ToManagedString(ListAccessor.GetTypeName(sweptArea))

                            ' The first profile type supplies three dimensions and three axis
                            ' vectors. The second type supplies one dimension and two axes, which
                            ' leaves dimension2, dimension3 and profileAxis3 at zero.
                            If typeName.Equals(StringTable.GetString(3158), StringComparison.OrdinalIgnoreCase) Then

                                ListAccessor.GetRealAttribute(sweptArea, StringTable.GetString(3254), 9, dimension1)
                                ListAccessor.GetRealAttribute(sweptArea, StringTable.GetString(3268), 9, dimension2)
                                ListAccessor.GetRealAttribute(sweptArea, StringTable.GetString(3284), 9, dimension3)

                                Dim profilePosition As Long = 0
                                If ListAccessor.GetAttribute(sweptArea, StringTable.GetString(3300), 6, profilePosition) <> 0 Then
                                    profileOrigin = ArrayMarshal.GetCoordinates(profilePosition, StringTable.GetString(2886))
                                End If

                                Dim axisRef1 As Long = 0
                                If ListAccessor.GetAttribute(sweptArea, StringTable.GetString(3326), 6, axisRef1) <> 0 Then
                                    profileAxis1 = ArrayMarshal.GetCoordinates(axisRef1, StringTable.GetString(2924))
                                End If

                                Dim axisRef2 As Long = 0
                                If ListAccessor.GetAttribute(sweptArea, StringTable.GetString(3340), 6, axisRef2) <> 0 Then
                                    profileAxis2 = ArrayMarshal.GetCoordinates(axisRef2, StringTable.GetString(2924))
                                End If

                                Dim axisRef3 As Long = 0
                                If ListAccessor.GetAttribute(sweptArea, StringTable.GetString(3354), 6, axisRef3) <> 0 Then
                                    profileAxis3 = ArrayMarshal.GetCoordinates(axisRef3, StringTable.GetString(2924))
                                End If

                            ElseIf typeName.Equals(StringTable.GetString(3368), StringComparison.OrdinalIgnoreCase) Then

                                ListAccessor.GetRealAttribute(sweptArea, StringTable.GetString(3254), 9, dimension1)

                                Dim profilePosition As Long = 0
                                If ListAccessor.GetAttribute(sweptArea, StringTable.GetString(3300), 6, profilePosition) <> 0 Then
                                    profileOrigin = ArrayMarshal.GetCoordinates(profilePosition, StringTable.GetString(2886))
                                End If

                                Dim axisRef1 As Long = 0
                                If ListAccessor.GetAttribute(sweptArea, StringTable.GetString(3326), 6, axisRef1) <> 0 Then
                                    profileAxis1 = ArrayMarshal.GetCoordinates(axisRef1, StringTable.GetString(2924))
                                End If

                                Dim axisRef2 As Long = 0
                                If ListAccessor.GetAttribute(sweptArea, StringTable.GetString(3340), 6, axisRef2) <> 0 Then
                                    profileAxis2 = ArrayMarshal.GetCoordinates(axisRef2, StringTable.GetString(2924))
                                End If

                            Else
                                ReportWarning(StringTable.GetString(3444))
                                Return False
                            End If

                            Dim source As Long = 0
                            definition = 0

                            ' The source link is optional; without it, definition stays 0 and
                            ' location, axis and refDirection stay zero-filled. When the link is
                            ' present the definition is required, and its absence aborts the read.
                            If ListAccessor.GetAttribute(item, StringTable.GetString(3536), 6, source) <> 0 Then

                                definition = 0

                                If ListAccessor.GetAttribute(source, StringTable.GetString(3566), 6, definition) = 0 Then
                                    ReportWarning(StringTable.GetString(3610))
                                    Return False
                                End If

                                Dim placement As Long = 0

                                ' This placement is read directly as location, axis and reference
                                ' direction rather than through BuildMatrix, so no parent chain or
                                ' unit conversion applies to it.
                                If ListAccessor.GetAttribute(source, StringTable.GetString(3716), 6, placement) <> 0 Then

                                    Dim locationRef As Long = 0
                                    If ListAccessor.GetAttribute(placement, StringTable.GetString(2866), 6, locationRef) <> 0 Then
                                        location = ArrayMarshal.GetCoordinates(locationRef, StringTable.GetString(2886))
                                    End If

                                    Dim axisRef As Long = 0
                                    If ListAccessor.GetAttribute(placement, StringTable.GetString(2912), 6, axisRef) <> 0 Then
                                        axis = ArrayMarshal.GetCoordinates(axisRef, StringTable.GetString(2924))
                                    End If

                                    Dim refDirectionRef As Long = 0
                                    If ListAccessor.GetAttribute(placement, StringTable.GetString(2958), 6, refDirectionRef) <> 0 Then
                                        refDirection = ArrayMarshal.GetCoordinates(refDirectionRef, StringTable.GetString(2924))
                                    End If

                                End If

                            End If

                            ' The profile is keyed by the definition's instance id, so items that
                            ' share one definition share that id.
                            Dim profile As New ProfileData(ListAccessor.GetInstanceId(definition), dimension1, dimension2, dimension3, location, axis, refDirection, profileOrigin, profileAxis1, profileAxis2, profileAxis3)

                            If useOuterCurve Then
                                outerCurve.Add(profile)
                            Else
                                innerCurve.Add(profile)
                            End If

                        ElseIf typeName.Equals(StringTable.GetString(3746), StringComparison.OrdinalIgnoreCase) Then

                            ' Items of this type are not added to either state. Seeing one keeps
                            ' hasRepresentation True even when nothing else was collected.
                            hasSkippedItem = True

                        Else

                            ' Every other type is kept only by its instance id, as a Measure,
                            ' without its geometry being read.
                            Dim measureItem As New Measure(ListAccessor.GetInstanceId(item))

                            If useOuterCurve Then
                                outerCurve.Add(measureItem)
                            Else
                                innerCurve.Add(measureItem)
                            End If

                        End If

                    Next

                Next

            End If

        Else

            hasRepresentation = False

        End If

        ' The result is True as soon as either state holds items; both states may be non-empty.
        If outerCurve IsNot Nothing AndAlso outerCurve.HasItems() Then Return True

        If innerCurve IsNot Nothing Then
            If innerCurve.HasItems() Then
                Return True
            End If
        End If

        ' Reaching this point means nothing was collected. A product whose representations held
        ' only skipped-type items still counts as having a representation.
        If Not hasSkippedItem Then
            hasRepresentation = False
        End If

        Return False

    End Function


    ''' <summary>
    ''' Sets found to whether entity carries the attribute looked up here, judged by a nonzero
    ''' return from GetAttribute.
    ''' </summary>
    Private Shared Function ReadFlagState(ByVal entity As Long, ByRef state As ExportState, ByVal strict As Boolean, ByRef found As Boolean) As Boolean

        Dim value As Long

        If ListAccessor.GetAttribute(entity, StringTable.GetString(2550), 6, value) <> 0 Then
            found = True
        Else
            found = False
        End If

        Return False

    End Function


    ''' <summary>
    ''' Writes target into the same attribute on each entity in the list; an empty list changes
    ''' nothing.
    ''' </summary>
    Private Shared Sub SetEachProperty(ByVal target As Long, ByVal entities As IList(Of Long))

        For Each entity As Long In entities
            ListAccessor.SetAttribute(entity, StringTable.GetString(2778), 6, target)
        Next

    End Sub

End Class

End Namespace
