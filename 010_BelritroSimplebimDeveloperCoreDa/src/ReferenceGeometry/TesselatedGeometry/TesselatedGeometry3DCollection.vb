' Written for part 010 from ReferenceGeometry3D.vb's calls (New(owner), Count, LargestVertexCount): the
' tessellated geometry items of one 3D reference geometry. Nothing in the first commit declares it.
Imports System.Collections.ObjectModel

Namespace ReferenceGeometry.TesselatedGeometry
    Friend NotInheritable Class TesselatedGeometry3DCollection
        Inherits Collection(Of ISerializable3DItem)

        Private ReadOnly m_owner As ReferenceGeometry3D

        Friend Sub New(owner As ReferenceGeometry3D)
            MyBase.New
            m_owner = owner
        End Sub

        ''' <summary>
        ''' The vertex count of the item with the most vertices, 0 when empty.
        ''' </summary>
        Friend ReadOnly Property LargestVertexCount As Integer
            Get
                Dim largest As Integer = 0
                For Each item As ISerializable3DItem In Me
                    If item.VertexCount > largest Then largest = item.VertexCount
                Next
                Return largest
            End Get
        End Property
    End Class
End Namespace
