' Holds per-node 2D appearance overrides keyed by Geometry2DNodeKey, and enumerating it yields
' only the node keys. WriteContent stores the overrides as a count followed by pairs of node key
' integer and appearance key string. ReadContent reads that same layout back, translating node
' keys through the cube when style data is included and resolving each appearance key through the
' cube's Appearances2D. Equality compares which keys are present and their appearances, not their
' order.
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace ReferenceGeometry
    Public Class Appearance2DNodeOverride
        Implements IEnumerable(Of Geometry2DNodeKey)

        ''' <summary>
        ''' Keyed by the Geometry2DNodeKey itself, so lookups rely on that type's own equality.
        ''' </summary>
        Private [overrides] As Dictionary(Of Geometry2DNodeKey, Appearance2D)

        Friend Sub New()
            [overrides] = New Dictionary(Of Geometry2DNodeKey, Appearance2D)
        End Sub

        Public Sub AddOrReplace(ByVal nodeKey As Geometry2DNodeKey, ByVal appearance As Appearance2D)
            If Not [overrides].ContainsKey(nodeKey) Then
                [overrides].Add(nodeKey, appearance)
            Else
                [overrides](nodeKey) = appearance
            End If
        End Sub

        Public Function TryGetValue(ByVal nodeKey As Geometry2DNodeKey, ByRef appearance As Appearance2D) _
            As Boolean
            Return [overrides].TryGetValue(nodeKey, appearance)
        End Function

        Public Sub Clear()
            [overrides].Clear()
        End Sub

        ''' <summary>
        ''' Clears first so the result holds exactly other's entries; passing this same instance
        ''' leaves it empty, since the clear runs before the loop.
        ''' </summary>
        Public Sub CopyFrom(ByVal other As Appearance2DNodeOverride)
            Me.overrides.Clear()
            For Each kvp As KeyValuePair(Of Geometry2DNodeKey, Appearance2D) In other.overrides
                Me.overrides.Add(kvp.Key, kvp.Value)
            Next
        End Sub

        ''' <summary>
        ''' Layout is Int32 count, then for each entry an Int32 node key Value and the appearance's
        ''' Key string, in dictionary enumeration order; for example, two overrides write 2, k1,
        ''' "a", k2, "b".
        ''' </summary>
        Friend Sub WriteContent(ByVal writer As StreamSectionWriter)
            writer.WriteInt32([overrides].Count)
            For Each override As KeyValuePair(Of Geometry2DNodeKey, Appearance2D) In [overrides]
                writer.WriteInt32(override.Key.Value)
                writer.WriteString(override.Value.Key)
            Next
        End Sub

        ''' <summary>
        ''' Appends to existing entries without clearing, and uses Add, so a read key equal to one
        ''' already present, including two keys translated to the same value, throws
        ''' ArgumentException.
        ''' </summary>
        Friend Sub ReadContent(ByVal reader As StreamSectionReader, ByVal includeStyleData As Boolean, ByVal cube As Cube)

            Dim count As Integer = reader.ReadInt32()
            ' Runs count times, so a stored count of zero or less reads no pairs.
            For index As Integer = 1 To count
                Dim nodeKey As Integer = reader.ReadInt32()
                Dim appearanceKey As String = reader.ReadString()

                If includeStyleData Then
                    ' With style data, the stored node key is passed through
                    ' cube.TranslateNodeKey; otherwise it is used as written.
                    nodeKey = cube.TranslateNodeKey(nodeKey)
                End If

                ' Turns the stored key string back into the cube's Appearance2D, the inverse of
                ' writing override.Value.Key.
                Dim appearance As Appearance2D = cube.Appearances2D.Item(appearanceKey)

                [overrides].Add(New Geometry2DNodeKey(nodeKey), appearance)
            Next
        End Sub

        ''' <summary>
        ''' Yields node keys only; appearances are reached through TryGetValue.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator(Of Geometry2DNodeKey) _
            Implements IEnumerable(Of Geometry2DNodeKey).GetEnumerator
            Return [overrides].Keys.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        ''' <summary>
        ''' Equal when both hold the same number of entries and every key here is found in other
        ''' with an appearance equal by Appearance2D.Equals, so the order of entries does not
        ''' matter.
        ''' </summary>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If TypeOf obj Is Appearance2DNodeOverride Then
                Dim other As Appearance2DNodeOverride = CType(obj, Appearance2DNodeOverride)
                If Me.Count = other.Count Then
                    Dim otherAppearance As Appearance2D = Nothing
                    For Each kvp As KeyValuePair(Of Geometry2DNodeKey, Appearance2D) In [overrides]
                        If Not other.TryGetValue(kvp.Key, otherAppearance) Then
                            Equals = False
                            Exit Function
                        End If
                        If Not otherAppearance.Equals(kvp.Value) Then
                            Equals = False
                            Exit Function
                        End If
                    Next
                    Equals = True
                Else
                    Equals = False
                End If
            Else
                Equals = False
            End If
        End Function
    End Class
End Namespace
