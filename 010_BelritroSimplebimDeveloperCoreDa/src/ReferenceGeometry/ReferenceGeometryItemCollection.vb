' Keeps reference geometry items in a dictionary keyed by integer key values, and takes new keys
' from a counter that every instance shares. Items come in through add, which sets the key and
' registers the item. They leave through Remove or Unregister, which close and drop an item only
' once its actor reference count reaches zero. Item and Contains look items up by key, and Clear
' closes every item and detaches the collection from its ReferenceGeometry3D.
Imports Belritro.simplebim.Developer.Core.Application


Imports Belritro.simplebim.Developer.Core.Decimator
Imports Belritro.simplebim.Developer.Core.DataCube.InputOutput
Imports Belritro.simplebim.Developer.Core.Math.RBush
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.Extension

Namespace ReferenceGeometry

    Friend Partial Class ReferenceGeometryItemCollection
        Implements IEnumerable(Of Geometry3DItemBase)
        Private source As Object

        Private l As Dictionary(Of Integer, Geometry3DItemBase)

        ''' <summary>
        ''' Shared, so keys handed out by one collection are never reused by another while the
        ''' process runs.
        ''' </summary>
        Private Shared size_calculator As Integer


        Friend Sub New(source As ReferenceGeometry3D)
            Me.source = source
            l = New Dictionary(Of Integer, Geometry3DItemBase)

        End Sub

        Friend ReadOnly Property Database As ReferenceGeometry3D
            Get
                Return CType(source, ReferenceGeometry3D)
            End Get
        End Property

        Friend Function Contains(key As ReferenceGeometryItemKey) As Boolean
            Return l.ContainsKey(key.Value)
        End Function

        Friend ReadOnly Property Count As Integer
            Get
                Return l.Count
            End Get
        End Property


        Friend Function add(a As Geometry3DItemBase, sv As Integer) As ReferenceGeometryItemKey

            Dim q As Integer
            ' With sv = -1 the next key comes from the counter. An explicit key lifts the counter
            ' past it: with the counter at 5, adding key 9 sets it to 9, so the next automatic key
            ' is 10.
            If sv = -1 Then
                size_calculator = size_calculator + 1
                q = size_calculator
            Else
                q = sv
                If q > size_calculator Then
                    size_calculator = q
                End If
            End If


            a.KeyValue = q

            a.Register()
            ' Dictionary.Add throws ArgumentException if the key is already present.
            l.Add(a.KeyValue, a)
            Return New ReferenceGeometryItemKey(a.KeyValue)
        End Function


        Friend Sub Remove(key As ReferenceGeometryItemKey)
            Dim e As Geometry3DItemBase = Nothing
            If Not l.TryGetValue(key.Value, e) Then
                Throw New System.ArgumentOutOfRangeException("target_not_found")
            End If
            ' Unregister looks the key up again itself, so this check only gives Remove its own
            ' not-found error.
            Me.Unregister(key)

        End Sub

        Friend Default ReadOnly Property Item(key As ReferenceGeometryItemKey) As Geometry3DItemBase
            Get
                Dim target As Geometry3DItemBase = Nothing
                If Not l.TryGetValue(key.Value, target) Then
                    Throw New System.ArgumentOutOfRangeException("target_not_found")

                End If
                Return target
            End Get
        End Property


        Friend Sub Unregister(key As ReferenceGeometryItemKey)
            Dim target As Geometry3DItemBase = Nothing
            If Not l.TryGetValue(key.Value, target) Then
                Throw New System.ArgumentOutOfRangeException("target_not_found")

            End If

            target.Unregister()

            ' An item in use by several actors stays in the collection until the last one
            ' unregisters it.
            If target.ActorReferenceCount = 0 Then

                target.Close()

                l.Remove(key.Value)
            End If

        End Sub


        ''' <summary>
        ''' Returns the largest count of any single item, not the total, and 0 when the collection
        ''' is empty. The cast throws if an item does not implement ISerializable3DItem.
        ''' </summary>
        Friend Function TriangleCount() As Integer
            Dim acc As Integer = 0
            For Each e In l
                Dim n As Integer = CType(e.Value, ISerializable3DItem).TriangleCount
                If n > acc Then
                    acc = n
                End If
            Next

            Return acc
        End Function

        Friend Function VertexCount() As Integer
            Dim acc As Integer = 0
            For Each e In l
                Dim n As Integer = CType(e.Value, ISerializable3DItem).VertexCount
                If n > acc Then
                    acc = n
                End If
            Next

            Return acc
        End Function


        Friend Sub Clear()
            For Each a In l
                a.Value.Close()
            Next

            ' After Clear the dictionary is gone, so any later member call on this collection
            ' fails.
            l = Nothing

            source = Nothing

        End Sub



        Public Function GetEnumerator() As IEnumerator(Of Geometry3DItemBase) Implements IEnumerable(Of Geometry3DItemBase).GetEnumerator
            Return l.Values.GetEnumerator
        End Function

        Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function


    End Class

End Namespace
