' Written for part 010 from ReferenceGeometry2D's calls (New(owner), Count): the triangles made from the
' 2D geometry of one reference geometry. Nothing in the first commit declares it.
Imports System.Collections.ObjectModel

Namespace ReferenceGeometry
    Friend NotInheritable Class Geometry2DTriangulator
        Inherits Collection(Of Integer())

        Private ReadOnly m_owner As ReferenceGeometry2D

        Friend Sub New(owner As ReferenceGeometry2D)
            MyBase.New
            m_owner = owner
        End Sub
    End Class
End Namespace
