' Groups the shapes that together make up one representation map, so that groups can be matched by
' their content rather than by identity, for example as a hash key. The hash is the XOR of the
' members' hashes and is kept current as shapes are added. Equals pairs each shape with a distinct
' matching shape in the other group, regardless of order.
Namespace Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex
Public Class SimilarMappedItem
    'a basik class which holds shape groups that play together in one representation map
    'only the shapes must be equal, not the ID
    Dim shapes As List(Of Shape)
    ''' <summary>
    ''' XOR makes the order of shapes irrelevant. An empty group hashes to 0, and a shape whose hash
    ''' h appears twice cancels out, because h Xor h = 0.
    ''' </summary>
    Dim hash As Int32
    ''' <summary>
    ''' Set when any member is a ShapeMappedItem and never cleared afterwards.
    ''' </summary>
    Dim containsInstanced As Boolean

    Sub New(shapes As List(Of Shape))
        ' The list is kept by reference, so AddShape also appends to the caller's list.
        Me.shapes = shapes
        For Each shp As Shape In shapes
            If TypeOf shp Is ShapeMappedItem Then
                containsInstanced = True
            End If
            hash = hash Xor shp.GetHashCode
        Next
    End Sub
    Sub AddShape(shape As Shape)
        'always appends at end
        If TypeOf shape Is ShapeMappedItem Then
            containsInstanced = True
        End If
        Me.shapes.Add(shape)
        hash = hash Xor shape.GetHashCode
    End Sub
    Function HasShapes() As Boolean
        If Me.shapes.Count > 0 Then
            Return True
        Else
            Return False
        End If
    End Function
    Public Overrides Function GetHashCode() As Integer
        Return hash
    End Function
    Public Overloads Overrides Function Equals(obj As Object) As Boolean
        If obj Is Nothing Then
            Return False
        ElseIf Not (TypeOf obj Is SimilarMappedItem) Then
            Return False
        Else
            Dim other As SimilarMappedItem = DirectCast(obj, SimilarMappedItem)
            If Me.shapes.Count <> other.shapes.Count Then
                Return False
            Else
                Dim b As Boolean = False

                ' A full comparison is used only for groups with more than one shape. Single-shape
                ' groups compare with checkEverything False, so two one-item ShapeMappedItem
                ' groups match on line number alone.
                If Me.shapes.Count > 1 Then
                    b = True
                End If

                ' Copies the other group's list so that matched shapes can be removed without
                ' changing that group. Two empty groups skip the loop and are equal.
                Dim remaining As New List(Of Shape)(other.shapes)
                For Each mtrl As Shape In Me.shapes
                    Dim o As Shape
                    Dim tg As Boolean = False
                    ' Matches are paired off, so one shape in other can match only one of Me's
                    ' shapes.
                    For i As Integer = 0 To remaining.Count - 1
                        o = remaining(i)

                        If mtrl.Equals_internal(o, b) Then
                            tg = True
                            remaining.RemoveAt(i)
                            ' Leaving the loop here is required: RemoveAt shifts later items down
                            ' while the loop bound was fixed on entry, so continuing could read
                            ' past the end.
                            Exit For
                        End If
                    Next
                    If tg = False Then
                        Return False
                    End If
                Next

                Return True
            End If
        End If
    End Function
End Class
End Namespace
