Namespace ReferenceGeometry
    ''' <summary>
    ''' Keeps triangles in a list of fixed-length blocks, so no single list has to grow to the full
    ''' size. Every block before the last is full, and the last block holds LastIndex items.
    ''' </summary>
    Public Class Triangle3DWithNormalsCollection
        Implements IEnumerable(Of Triangle3DWithNormals)

        Private Triangle3DWithNormals_List_List As List(Of List(Of Triangle3DWithNormals))
        Private Triangle3DWithNormals_List_Index As Integer
        Private LastArrayIndex As Integer
        Private LastIndex As Integer
        Private IsDisposed As Boolean
        Private ArrayLength As Integer

        ''' <summary>
        ''' Creates a new List.
        ''' </summary>
        Public Sub New()
            Triangle3DWithNormals_List_List = New List(Of List(Of Triangle3DWithNormals))()
            Triangle3DWithNormals_List_Index = 0
            LastArrayIndex = 0
            LastIndex = 0
            ' Stays True until the first Add, so an empty collection reports a Count of 0 and its
            ' indexer returns Nothing.
            IsDisposed = True
            ' This is the default block length. The sized constructor always picks a length of 884
            ' or less.
            ArrayLength = 885
        End Sub

        ''' <summary>
        ''' Creates a new list with the given capacity.
        ''' </summary>
        ''' <param name="capacity">The total capacity this list can use</param>
        Public Sub New(ByVal capacity As Integer)
            Dim int_optimalCapacity As Integer
            ' Finds the fewest blocks n for which the block length Ceiling(capacity / n) is below
            ' 885. For a capacity of 2000, n = 1 gives 2000, n = 2 gives 1000 and n = 3 gives 667,
            ' so the result is three blocks of 667. When capacity is 1 or more, the loop always
            ' exits by n = capacity, where the length is 1.
            For int_optimalCapacity = 1 To capacity
                If System.Math.Ceiling(capacity / int_optimalCapacity) < 885 Then
                    Exit For
                End If
            Next

            ' The block count is used only as the initial capacity of the outer list.
            Triangle3DWithNormals_List_Index = int_optimalCapacity
            Triangle3DWithNormals_List_List = New List(Of List(Of Triangle3DWithNormals))(Triangle3DWithNormals_List_Index)
            LastArrayIndex = 0
            LastIndex = 0
            IsDisposed = True
            ArrayLength = System.Math.Max(1, CInt(System.Math.Ceiling(capacity / int_optimalCapacity)))
        End Sub

        ''' <summary>
        ''' Gets the Triangle3D at the given index.
        ''' </summary>
        ''' <param name="index">The index of the Triangle3D to get</param>
        ''' <returns>The Triangle3D at this index, or Nothing if there is none</returns>
        Default Public ReadOnly Property Item(ByVal index As Integer) As Triangle3DWithNormals?
            Get
                If IsDisposed Or index < 0 Then Return Nothing

                ' In VB, "/" divides as Double, so Floor yields the block number. With a block
                ' length of 885, index 1000 maps to block 1, element 115.
                Dim arrayIndex As Integer = CInt(System.Math.Floor(index / ArrayLength))
                Dim elementIndex As Integer = index Mod ArrayLength

                If arrayIndex + 1 > Triangle3DWithNormals_List_List.Count Then Return Nothing
                ' Only the last block can be partly filled, and its elements at or past LastIndex
                ' have not been added yet.
                If arrayIndex + 1 = Triangle3DWithNormals_List_List.Count AndAlso elementIndex + 1 > LastIndex Then Return Nothing

                Return Triangle3DWithNormals_List_List(arrayIndex)(elementIndex)
            End Get
        End Property

        ''' <summary>
        ''' Gets the total amount of Triangle3Ds in this storage.
        ''' </summary>
        Public ReadOnly Property Count As Integer
            Get
                If IsDisposed Then
                    Return 0
                Else
                    ' For example, two full blocks of 885 plus 10 items in the third give 1780.
                    Return LastArrayIndex * ArrayLength + LastIndex
                End If
            End Get
        End Property

        ''' <summary>
        ''' Adds the given Triangle3D to this storage.
        ''' </summary>
        ''' <param name="item">The Triangel3D to add</param>
        Public Sub Add(ByVal item As Triangle3DWithNormals)
            If Triangle3DWithNormals_List_List.Count = 0 Then
                ' Each block is created with its full length as capacity, so it never reallocates
                ' while it fills.
                Triangle3DWithNormals_List_List.Add(New List(Of Triangle3DWithNormals)(ArrayLength))
            ElseIf LastIndex = ArrayLength Then
                ' A new block is opened only when the current one is full. Blocks are never
                ' removed, so after every Add the block count equals LastArrayIndex + 1.
                If LastArrayIndex + 2 > Triangle3DWithNormals_List_List.Count Then
                    Triangle3DWithNormals_List_List.Add(New List(Of Triangle3DWithNormals)(ArrayLength))
                End If
                LastArrayIndex += 1
                LastIndex = 0
            End If
            Triangle3DWithNormals_List_List(LastArrayIndex).Add(item)
            LastIndex += 1
            IsDisposed = False
        End Sub

        ''' <summary>
        ''' Trimms the execess capacity.
        ''' </summary>
        Public Sub TrimExcess()
            ' Only the last block can have spare capacity. If this is called before any Add, there
            ' is no block 0 and there is nothing to trim.
            If Triangle3DWithNormals_List_List.Count = 0 Then Return
            Triangle3DWithNormals_List_List(LastArrayIndex).TrimExcess()
        End Sub

        ''' <summary>
        ''' Returns an enumerator for this class.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator(Of Triangle3DWithNormals) Implements IEnumerable(Of Triangle3DWithNormals).GetEnumerator
            Return New Triangle3DWithNormalsEnumerator(Me)
        End Function

        ''' <summary>
        ''' Returns an enumerator for this class.
        ''' </summary>
        Public Function GetEnumerator1() As System.Collections.IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    ''' <summary>
    ''' Walks the parent by index through its indexer. It stops at the first index with no triangle,
    ''' and it sees triangles added during enumeration.
    ''' </summary>
    Public Class Triangle3DWithNormalsEnumerator
        Implements IEnumerator(Of Triangle3DWithNormals)

        Private ParentCollection As Triangle3DWithNormalsCollection
        Private Index As Integer
        Private Current_Triangle3D As Triangle3DWithNormals?
        Private IsDisposed As Boolean

        ''' <summary>
        ''' Creates a new enumerator for the given Triangle3DWithNormalsCollection.
        ''' </summary>
        ''' <param name="parent">The parent Triangle3DWithNormalsCollection</param>
        Friend Sub New(ByVal parent As Triangle3DWithNormalsCollection)
            Me.ParentCollection = parent
            Index = 0
        End Sub

        ''' <summary>
        ''' Gets the Current Triangle3D.
        ''' </summary>
        Public ReadOnly Property Current As Triangle3DWithNormals Implements IEnumerator(Of Triangle3DWithNormals).Current
            Get
                ' Before the first MoveNext, or after MoveNext returns False, this holds no value
                ' and reading Value throws InvalidOperationException.
                Return Current_Triangle3D.Value
            End Get
        End Property

        Private ReadOnly Property Current1 As Object Implements System.Collections.IEnumerator.Current
            Get
                Return Current
            End Get
        End Property

        ''' <summary>
        ''' Moves to the next index and save its Triangle3D.
        ''' </summary>
        Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
            Current_Triangle3D = ParentCollection(Index)
            Index += 1
            Return Current_Triangle3D.HasValue
        End Function

        ''' <summary>
        ''' Resets the index.
        ''' </summary>
        Public Sub Reset() Implements System.Collections.IEnumerator.Reset
            Index = 0
            Current_Triangle3D = Nothing
        End Sub

        ''' <summary>
        ''' Disposes the content of this enumerator.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' The parent reference is dropped only on the disposing path, but the flag is set
            ' either way.
            If Not IsDisposed And disposing Then
                ParentCollection = Nothing
            End If
            IsDisposed = True
        End Sub

        ''' <summary>
        ''' Disposes this enumerator.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
    End Class
End Namespace
