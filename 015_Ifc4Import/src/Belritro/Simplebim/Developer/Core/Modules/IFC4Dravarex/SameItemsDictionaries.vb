Imports Belritro.Simplebim.Developer.Core.DataCube.Identification


Namespace Belritro.Simplebim.Developer.Core.Modules.IFC4Dravarex
    ''' <summary>
    ''' The same geometry collection. This is the key to the dictionary used for grouping points to lines, lines to polylines, polylines to polygons ..
    ''' </summary>
    Public Class SameGeometryCollection

        ''' <summary>
        ''' Sets the internal data members.
        ''' </summary>
        ''' <param name="referenceGeometryItemKeys">The list of geometry keys.</param>
        Friend Sub New(referenceGeometryItemKeys As List(Of SameGeometryLeafNode))
            ' The list is kept by reference, so altering it after construction leaves the stored
            ' hash code out of step with Equals.
            Me.mReferenceGeometryItemKeys = referenceGeometryItemKeys
            For Each item As SameGeometryLeafNode In referenceGeometryItemKeys
                ' XOR makes the hash independent of item order, matching Equals, which also
                ' ignores order. An empty list hashes to 0, and two equal items cancel each other
                ' out.
                mHashCode = mHashCode Xor item.GetHashCode
            Next
        End Sub

        ''' <summary>
        ''' The internal data members.
        ''' </summary>
        Private mReferenceGeometryItemKeys As List(Of SameGeometryLeafNode)
        Private mHashCode As Integer

        ''' <summary>
        ''' Gets the hash code combined from the hash codes of all leaf nodes.
        ''' </summary>
        ''' <returns>The combined hash code.</returns>
        Public Overrides Function GetHashCode() As Integer
            Return mHashCode
        End Function


        ''' <summary>
        ''' Is the container search for the same geometry collection as specified by obj.
        ''' </summary>
        ''' <param name="obj">The the same geometry collection to search for.</param>
        ''' <returns>True if the specified the same geometry collection is already used.</returns>
        Public Overrides Function Equals(obj As Object) As Boolean
            If obj Is Nothing Then
                Return False
            End If
            If Not TypeOf obj Is SameGeometryCollection Then
                Return False
            End If
            Dim sameColl As SameGeometryCollection = CType(obj, SameGeometryCollection)
            ' Counts must match first. Each item is then looked up by a linear scan of the other
            ' list, and each entry of the other list can be matched only once.
            If mReferenceGeometryItemKeys.Count <> sameColl.mReferenceGeometryItemKeys.Count Then
                Return False
            End If
            Dim matched(sameColl.mReferenceGeometryItemKeys.Count - 1) As Boolean
            For Each itemKey As SameGeometryLeafNode In mReferenceGeometryItemKeys
                Dim thisItemFound As Boolean = False
                For otherIndex As Integer = 0 To sameColl.mReferenceGeometryItemKeys.Count - 1
                    If Not matched(otherIndex) AndAlso itemKey.Equals(sameColl.mReferenceGeometryItemKeys(otherIndex)) Then
                        matched(otherIndex) = True
                        thisItemFound = True
                        Exit For
                    End If
                Next
                If thisItemFound = False Then
                    Return False
                End If
            Next
            Return True
        End Function
    End Class

    ''' <summary>
    ''' Geometry key, that contains the key part and data part
    ''' key part is used for geometry dictionary comparison
    ''' data part is used for polyline && embedded lines coordinates
    ''' </summary>
    Public Class SameGeometryLeafNode

        ''' <summary>
        ''' The geometry key.
        ''' </summary>
        Private GeometryKey As Geometry3DItemKey
        ''' <summary>
        ''' Coordinates buffer
        ''' </summary>
        Private mCoordinates As Double()
        ''' <summary>
        ''' Gets the stored hash code.
        ''' </summary>
        ''' <returns>The hash code.</returns>
        Public Overrides Function GetHashCode() As Integer
            Return mHashCode


        End Function

        Private mHashCode As Integer

        ''' <summary>
        ''' Does the container search for the same ReferenceGeometryItemKey as specified by obj.
        ''' </summary>
        ''' <param name="obj">The the same ReferenceGeometryItemKey to search for.</param>
        ''' <returns>True if the specified the same ReferenceGeometryItemKey is already used.</returns>
        Public Overrides Function Equals(obj As Object) As Boolean
            If obj Is Nothing Then
                Return False
            End If
            If Not TypeOf obj Is SameGeometryLeafNode Then
                Return False
            End If
            Dim otherRefGeomKey As SameGeometryLeafNode = CType(obj, SameGeometryLeafNode)
            ' Geometry keys must match before any coordinate is checked.
            If Not Me.GeometryKey = otherRefGeomKey.GeometryKey Then
                Return False
            End If
            Dim n As Integer
            ' Exactly 16 coordinates are compared, so both buffers need at least 16 entries or an
            ' IndexOutOfRangeException is raised. Values must match exactly, so 1.0 and 1.0000001
            ' differ.
            For n = 0 To 15
                If mCoordinates(n) <> otherRefGeomKey.mCoordinates(n) Then
                    Return False
                End If
            Next
            Return True
        End Function
    End Class


End Namespace
