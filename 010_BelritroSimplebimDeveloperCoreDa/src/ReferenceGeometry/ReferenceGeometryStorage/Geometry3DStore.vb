' Written for part 010 from ReferenceGeometry3D.StorageAndEvents.vb's calls (New(owner), LargestTriangleCount, Dispose):
' the stored 3D geometry items of one reference geometry. Nothing in the first commit declares it.
Imports System.Collections.ObjectModel

Namespace ReferenceGeometry.ReferenceGeometryStorage
    Friend NotInheritable Class Geometry3DStore
        Inherits Collection(Of ISerializable3DItem)
        Implements IDisposable

        Private ReadOnly m_owner As ReferenceGeometry3D

        Friend Sub New(owner As ReferenceGeometry3D)
            MyBase.New
            m_owner = owner
        End Sub

        ''' <summary>
        ''' The triangle count of the item with the most triangles, 0 when empty.
        ''' </summary>
        Friend ReadOnly Property LargestTriangleCount As Integer
            Get
                Dim largest As Integer = 0
                For Each item As ISerializable3DItem In Me
                    If item.TriangleCount > largest Then largest = item.TriangleCount
                Next
                Return largest
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            Me.Clear()
        End Sub
    End Class
End Namespace
