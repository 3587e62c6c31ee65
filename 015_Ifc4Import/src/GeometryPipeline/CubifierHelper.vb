' These shared helpers support a geometry step of the class in two ways: they measure and
' fingerprint a mesh, and they decide per item whether it needs special handling. The mesh routine
' walks an indexed coordinate buffer and returns the raw and rounded bounding boxes and a
' rounded-coordinate hash through ByRef outputs. A second routine uses such a hash to pick one of
' 255 dictionaries and look up an existing geometry key, and another maps vertex count to a
' tolerance. The rest read an item's attribute or class name and compare it case-insensitively
' with fixed table strings; two of them also set flags on a target item. They keep no state of
' their own, so they can be called in any order.
Imports System.Math
Imports Belritro.Simplebim.Developer.Core.BasicGeometricEntities
Imports Belritro.Simplebim.Developer.Core.DataCube.Converters
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Helpers
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Items
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.SplittedGeometry3DItems
Imports System.Runtime.CompilerServices
Imports ArrayInterop
Imports Interop
Imports ResourceStrings

Namespace GeometryPipeline
Partial Friend Class CubifierHelper

    ''' <summary>
    ''' Finds the axis-aligned extent of the count vertices that indices points at, and builds a
    ''' hash of their rounded coordinates. It writes bounds and roundedBounds only when
    ''' AreCoordinatesEquivalent accepts the extent, and the Boolean result says whether that
    ''' happened. The hash is written either way once at least one vertex is read.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Private Shared Function ComputeRoundedBounds(ByVal model As Model, ByRef coordinates As [Double](), ByRef indices As Int32(), ByVal item As Int64, ByVal count As Int64, ByRef bounds As [Double](), ByRef roundedBounds As [Double](), ByRef hash As Int64, ByVal hasNormals As Boolean, ByVal decimals As Int32) As Boolean
        Dim result As Boolean
        Dim roundedX As [Double]
        Dim roundedY As [Double]
        Dim roundedZ As [Double]
        Dim pointX As [Double]
        Dim pointY As [Double]
        Dim pointZ As [Double]
        Dim maxX As [Double]
        Dim maxY As [Double]
        Dim maxZ As [Double]
        Dim minX As [Double]
        Dim minY As [Double]
        Dim minZ As [Double]
        Dim index As Int32
        Dim stride As Int32

        ' Each vertex takes six doubles when hasNormals is set and three otherwise, and its
        ' position is always the first three.
        stride = 0
        If hasNormals = True Then
            stride = 6
        Else
            stride = 3
        End If
        For index = 0 To count - 1
            ' An index is scaled to a buffer offset: with stride 6 and indices(index) = 4, x, y
            ' and z are read from coordinates(24), (25) and (26).
            pointX = coordinates(indices(index) * stride)
            pointY = coordinates(indices(index) * stride + 1)
            pointZ = coordinates(indices(index) * stride + 2)
            ' Math.Round rounds midpoints to even by default, so Round(0.125, 2) gives 0.12. The
            ' rounded values feed only the hash; the extent below is tracked on the unrounded
            ' points.
            roundedX = Round(pointX, decimals)
            roundedY = Round(pointY, decimals)
            roundedZ = Round(pointZ, decimals)
            ' The first vertex seeds both extremes and the hash. If count is 0 the loop never
            ' runs, the extremes stay 0 and hash keeps whatever value the caller passed in.
            If index = 0 Then
                minX = pointX
                minY = pointY
                minZ = pointZ
                maxX = pointX
                maxY = pointY
                maxZ = pointZ
                ' A starting hash XOR-combines the three rounded hash codes, so swapping two
                ' coordinates of the first vertex leaves it unchanged.
                hash = roundedX.GetHashCode() Xor roundedY.GetHashCode() Xor roundedZ.GetHashCode()
            Else
                If minX > pointX Then
                    minX = pointX
                End If
                If minY > pointY Then
                    minY = pointY
                End If
                If minZ > pointZ Then
                    minZ = pointZ
                End If
                If maxX < pointX Then
                    maxX = pointX
                End If
                If maxY < pointY Then
                    maxY = pointY
                End If
                If maxZ < pointZ Then
                    maxZ = pointZ
                End If
                ' In VB + binds tighter than Xor, so this is (hash + hx) Xor hy Xor hz. The
                ' addition makes the result depend on the order in which vertices are visited, not
                ' only on which vertices are present.
                hash = hash + roundedX.GetHashCode() Xor roundedY.GetHashCode() Xor roundedZ.GetHashCode()
            End If
        Next

        ' The outputs are left untouched when the extent is rejected, so callers must check the
        ' result before reading bounds or roundedBounds.
        If Not AreCoordinatesEquivalent(model, minX, maxX, minY, maxY, minZ, maxZ) Then
            result = False
        Else
            ' Layout is min X, Y, Z in slots 0 to 2 and max X, Y, Z in slots 3 to 5, so both
            ' arrays need at least six elements.
            bounds(0) = minX
            bounds(1) = minY
            bounds(2) = minZ
            bounds(3) = maxX
            bounds(4) = maxY
            bounds(5) = maxZ
            ' The rounded box is taken from the raw extremes after the loop, not built from the
            ' per-vertex rounded values.
            roundedBounds(0) = Round(minX, decimals)
            roundedBounds(1) = Round(minY, decimals)
            roundedBounds(2) = Round(minZ, decimals)
            roundedBounds(3) = Round(maxX, decimals)
            roundedBounds(4) = Round(maxY, decimals)
            roundedBounds(5) = RoundValue(maxZ, decimals)
            result = True
        End If

        Return result
    End Function

    ''' <summary>
    ''' Looks up a previously stored key for a geometry. hashKey selects a bucket in the lookup
    ''' array, itemId selects the inner dictionary, and geometry is the final key.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Private Shared Function TryGetGeometryKey(ByVal itemId As Int64, ByVal hashKey As Int64, ByVal geometry As SimilarReferenceGeometry, ByVal lookup As Dictionary(Of Int64, Dictionary(Of SimilarReferenceGeometry, Geometry3DItemKey))(), ByRef key As Geometry3DItemKey) As Boolean
        Dim result As Boolean

        ' Abs then Mod 255 gives a bucket from 0 to 254, so lookup needs 255 entries. For example,
        ' hashKey -1000 gives 1000 Mod 255 = 235. An entry can only be found with the same hash
        ' that placed it in its bucket.
        Dim bucket As Int32 = Abs(hashKey) Mod 255
        ' The outer Dictionary indexer throws KeyNotFoundException when itemId is absent from the
        ' bucket, so the item's inner dictionary must already exist. Only a missing geometry
        ' yields False.
        If lookup(bucket)(itemId).TryGetValue(geometry, key) Then
            result = True
        Else
            result = False
        End If

        Return result
    End Function

    ''' <summary>
    ''' Picks a tolerance that shrinks as the vertex count grows. Every branch returns True, so the
    ''' result never signals failure.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Private Shared Function TryGetTolerance(ByVal vertexCount As Int32, ByVal item As Int64, ByVal inherit As Boolean, ByVal model As Model, ByRef tolerance As Double) As Boolean
        Dim result As Boolean

        ' Thresholds are strict. A count of 6000 is not above 6000 but is above 2000, so it gets
        ' 0.7, while 6001 gets 0.5. 50001 gets 0.3, 200001 gets 0.2 and 400001 gets 0.15.
        If vertexCount > 400000 Then
            tolerance = 0.15
            result = True
        ElseIf vertexCount > 200000 Then
            tolerance = 0.2
            result = True
        ElseIf vertexCount > 50000 Then
            tolerance = 0.3
            result = True
        ElseIf vertexCount > 6000 Then
            tolerance = 0.5
            result = True
        ElseIf vertexCount > 2000 Then
            tolerance = 0.7
            result = True
        Else
            ' Meshes of 2000 vertices or fewer, including an empty one, get tolerance 0.
            tolerance = 0
            result = True
        End If

        Return result
    End Function

    ''' <summary>
    ''' Reads one attribute of item and, on a case-insensitive match with a single table value,
    ''' flags target and returns True. Otherwise target is left as it was and the result is False.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Private Shared Function TryApplyPreset(ByVal target As Int64, ByVal item As Int64, ByVal inherit As Boolean) As Boolean
        Dim result As Boolean

        Dim value As String = String.Empty
        ' inherit is passed straight to the attribute read. IsExcludedSelection reads this same
        ' attribute name but matches it against different values.
        value = ArrayMarshal.GetAttributeValue(item, StringTable.GetString(3778), inherit)
        If Not String.IsNullOrEmpty(value) AndAlso value.Equals(StringTable.GetString(3818), StringComparison.OrdinalIgnoreCase) Then
            ' The same SetItemFlags(target, 1, 1) call is made by IsExcludedSelection, so either
            ' check can set this flag on the target.
            ListAccessor.SetItemFlags(target, 1, 1)
            result = True
        Else
            result = False
        End If

        Return result
    End Function

    ''' <summary>
    ''' Decides from the class of item alone: it strips a prefix from the class name to choose a
    ''' group, then requires the full name to equal one of that group's listed names. It changes no
    ''' flags.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Private Shared Function MatchesCategory(ByVal target As Int64, ByVal item As Int64) As Boolean
        Dim result As Boolean
        Dim fullName As String
        Dim shortName As String

        fullName = String.Empty
        shortName = String.Empty
        fullName = String.Empty
        ' fullName is the name of the item's class as returned through ArrayMarshal. All later
        ' comparisons use OrdinalIgnoreCase, including those routed through EqualsWithComparison
        ' and StringStartsWith.
        fullName = ArrayMarshal.GetClassName(ListAccessor.GetItemClass(item))
        ' Only the prefix tests use the shortened name; the exact-name tests use fullName.
        shortName = Belritro.Simplebim.Developer.Core.Application.RemovePrefix(fullName, StringTable.GetString(3830), False)
        ' Groups are tried top to bottom and only the first prefix that matches is examined. If
        ' that group has no exact match, the result is False even when a later group lists the
        ' name, so reordering branches can change results.
        If shortName.StartsWith(GetStringResource(3840), StringComparison.OrdinalIgnoreCase) Then
            If fullName.Equals(StringTable.GetString(3846), StringComparison.OrdinalIgnoreCase) Then
                result = True
            ElseIf fullName.Equals(StringTable.GetString(3880), StringComparison.OrdinalIgnoreCase) Then
                result = True
            Else
                result = False
            End If
        ElseIf shortName.StartsWith(StringTable.GetString(3932), StringComparison.OrdinalIgnoreCase) Then
            If EqualsWithComparison(fullName, StringTable.GetString(3938), StringComparison.OrdinalIgnoreCase) Then
                result = True
            ElseIf fullName.Equals(GetStringResource(3976), StringComparison.OrdinalIgnoreCase) Then
                result = True
            ElseIf fullName.Equals(StringTable.GetString(4032), StringComparison.OrdinalIgnoreCase) Then
                result = True
            ElseIf fullName.Equals(StringTable.GetString(4052), StringComparison.OrdinalIgnoreCase) Then
                result = True
            ElseIf fullName.Equals(StringTable.GetString(4104), StringComparison.OrdinalIgnoreCase) Then
                result = True
            ElseIf fullName.Equals(StringTable.GetString(4140), StringComparison.OrdinalIgnoreCase) Then
                result = True
            Else
                result = False
            End If
        ElseIf shortName.StartsWith(StringTable.GetString(4178), StringComparison.OrdinalIgnoreCase) Then
            If fullName.Equals(StringTable.GetString(4184), StringComparison.OrdinalIgnoreCase) Then
                result = True
            ElseIf fullName.Equals(GetStringResource(4210), StringComparison.OrdinalIgnoreCase) Then
                result = True
            ElseIf fullName.Equals(StringTable.GetString(4254), StringComparison.OrdinalIgnoreCase) Then
                result = True
            ElseIf fullName.Equals(StringTable.GetString(4302), StringComparison.OrdinalIgnoreCase) Then
                result = True
            Else
                result = False
            End If
        ElseIf StringStartsWith(shortName, StringTable.GetString(4348), StringComparison.OrdinalIgnoreCase) Then
            If fullName.Equals(StringTable.GetString(4354), StringComparison.OrdinalIgnoreCase) Then
                result = True
            ElseIf fullName.Equals(StringTable.GetString(4398), StringComparison.OrdinalIgnoreCase) Then
                result = True
            Else
                result = False
            End If
        ElseIf shortName.StartsWith(StringTable.GetString(4456), StringComparison.OrdinalIgnoreCase) Then
            If fullName.Equals(StringTable.GetString(4462), StringComparison.OrdinalIgnoreCase) Then
                result = True
            ElseIf fullName.Equals(StringTable.GetString(4514), StringComparison.OrdinalIgnoreCase) Then
                result = True
            ElseIf fullName.Equals(GetStringResource(4546), StringComparison.OrdinalIgnoreCase) Then
                result = True
            ElseIf fullName.Equals(StringTable.GetString(4596), StringComparison.OrdinalIgnoreCase) Then
                result = True
            Else
                result = False
            End If
        ElseIf shortName.StartsWith(StringTable.GetString(4662), StringComparison.OrdinalIgnoreCase) Then
            If fullName.Equals(StringTable.GetString(4668), StringComparison.OrdinalIgnoreCase) Then
                result = True
            Else
                result = False
            End If
        ElseIf shortName.StartsWith(StringTable.GetString(4706), StringComparison.OrdinalIgnoreCase) Then
            If EqualsWithComparison(fullName, StringTable.GetString(4712), StringComparison.OrdinalIgnoreCase) Then
                result = True
            ElseIf fullName.Equals(StringTable.GetString(4744), StringComparison.OrdinalIgnoreCase) Then
                result = True
            ElseIf fullName.Equals(StringTable.GetString(4790), StringComparison.OrdinalIgnoreCase) Then
                result = True
            ElseIf fullName.Equals(StringTable.GetString(4844), StringComparison.OrdinalIgnoreCase) Then
                result = True
            ElseIf EqualsWithComparison(fullName, StringTable.GetString(4898), StringComparison.OrdinalIgnoreCase) Then
                result = True
            ElseIf fullName.Equals(StringTable.GetString(4950), StringComparison.OrdinalIgnoreCase) Then
                result = True
            Else
                result = False
            End If
        ElseIf shortName.StartsWith(GetStringResource(4990), StringComparison.OrdinalIgnoreCase) Then
            If fullName.Equals(StringTable.GetString(3098), StringComparison.OrdinalIgnoreCase) Then
                result = True
            ElseIf EqualsWithComparison(fullName, StringTable.GetString(4996), StringComparison.OrdinalIgnoreCase) Then
                result = True
            Else
                result = False
            End If
        ElseIf StringStartsWith(shortName, StringTable.GetString(5040), StringComparison.OrdinalIgnoreCase) Then
            If fullName.Equals(StringTable.GetString(5046), StringComparison.OrdinalIgnoreCase) Then
                result = True
            ElseIf fullName.Equals(StringTable.GetString(5066), StringComparison.OrdinalIgnoreCase) Then
                result = True
            Else
                result = False
            End If
        ElseIf shortName.StartsWith(StringTable.GetString(5126), StringComparison.OrdinalIgnoreCase) Then
            If fullName.Equals(StringTable.GetString(5132), StringComparison.OrdinalIgnoreCase) Then
                result = True
            ElseIf fullName.Equals(StringTable.GetString(5204), StringComparison.OrdinalIgnoreCase) Then
                result = True
            ElseIf fullName.Equals(GetStringResource(5250), StringComparison.OrdinalIgnoreCase) Then
                result = True
            ElseIf fullName.Equals(StringTable.GetString(5310), StringComparison.OrdinalIgnoreCase) Then
                result = True
            ElseIf fullName.Equals(GetStringResource(5354), StringComparison.OrdinalIgnoreCase) Then
                result = True
            ElseIf fullName.Equals(StringTable.GetString(5412), StringComparison.OrdinalIgnoreCase) Then
                result = True
            ElseIf fullName.Equals(StringTable.GetString(5456), StringComparison.OrdinalIgnoreCase) Then
                result = True
            Else
                result = False
            End If
        ElseIf shortName.StartsWith(StringTable.GetString(5508), StringComparison.OrdinalIgnoreCase) Then
            If fullName.Equals(StringTable.GetString(5514), StringComparison.OrdinalIgnoreCase) Then
                result = True
            ElseIf fullName.Equals(StringTable.GetString(5552), StringComparison.OrdinalIgnoreCase) Then
                result = True
            ElseIf fullName.Equals(StringTable.GetString(5606), StringComparison.OrdinalIgnoreCase) Then
                result = True
            ElseIf fullName.Equals(StringTable.GetString(5628), StringComparison.OrdinalIgnoreCase) Then
                result = True
            ElseIf fullName.Equals(GetStringResource(5690), StringComparison.OrdinalIgnoreCase) Then
                result = True
            ElseIf fullName.Equals(StringTable.GetString(5748), StringComparison.OrdinalIgnoreCase) Then
                result = True
            ElseIf EqualsWithComparison(fullName, StringTable.GetString(5796), StringComparison.OrdinalIgnoreCase) Then
                result = True
            ElseIf fullName.Equals(StringTable.GetString(5834), StringComparison.OrdinalIgnoreCase) Then
                result = True
            Else
                result = False
            End If
        ElseIf shortName.StartsWith(StringTable.GetString(5890), StringComparison.OrdinalIgnoreCase) Then
            If EqualsWithComparison(fullName, StringTable.GetString(5896), StringComparison.OrdinalIgnoreCase) Then
                result = True
            Else
                result = False
            End If
        Else
            ' A name with none of the listed prefixes never matches.
            result = False
        End If

        Return result
    End Function

    ''' <summary>
    ''' Reports whether an attribute of item holds one of four accepted values, compared
    ''' case-insensitively. It neither reads nor flags target.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Private Shared Function IsResultAffirmative(ByVal target As Int64, ByVal item As Int64, ByVal inherit As Boolean) As Boolean
        Dim result As Boolean
        Dim value As String = String.Empty

        value = ArrayMarshal.GetAttributeValue(item, StringTable.GetString(5944), inherit)
        ' A missing or empty value counts as not affirmative.
        If String.IsNullOrEmpty(value) Then
            result = False
        ElseIf value.Equals(StringTable.GetString(3818), StringComparison.OrdinalIgnoreCase) Then
            result = True
        ElseIf value.Equals(StringTable.GetString(5996), StringComparison.OrdinalIgnoreCase) Then
            result = True
        ElseIf value.Equals(StringTable.GetString(6006), StringComparison.OrdinalIgnoreCase) Then
            result = True
        ElseIf value.Equals(StringTable.GetString(6024), StringComparison.OrdinalIgnoreCase) Then
            result = True
        Else
            result = False
        End If

        Return result
    End Function

    ''' <summary>
    ''' Flags target when the attribute TryApplyPreset reads holds any of four other values, so one
    ''' attribute value can trigger at most one of the two methods.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Private Shared Function IsExcludedSelection(ByVal target As Int64, ByVal item As Int64, ByVal inherit As Boolean) As Boolean
        Dim result As Boolean
        Dim value As String = String.Empty

        value = ArrayMarshal.GetAttributeValue(item, StringTable.GetString(3778), inherit)
        ' Null or empty values are rejected before any comparison; OrElse stops at the first
        ' matching value.
        If Not String.IsNullOrEmpty(value) AndAlso (value.Equals(StringTable.GetString(6036), StringComparison.OrdinalIgnoreCase) OrElse value.Equals(StringTable.GetString(6048), StringComparison.OrdinalIgnoreCase) OrElse value.Equals(StringTable.GetString(6072), StringComparison.OrdinalIgnoreCase) OrElse value.Equals(StringTable.GetString(6094), StringComparison.OrdinalIgnoreCase)) Then
            ' The flag call and its arguments are identical to TryApplyPreset, so a caller cannot
            ' tell from target which check set it; only the return value differs.
            ListAccessor.SetItemFlags(target, 1, 1)
            result = True
        Else
            result = False
        End If

        Return result
    End Function
End Class
End Namespace
