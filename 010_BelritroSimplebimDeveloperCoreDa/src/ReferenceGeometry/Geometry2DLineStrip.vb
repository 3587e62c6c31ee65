' Defines the line strip kind of 2D geometry item. Each constructor hands its vertex and feature
' arrays, optional bounds and hash, or a stream reader straight to the base class. It reports the
' Geometry2DLineStrip section type and adds nothing of its own when appended to a stream section.
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace ReferenceGeometry
Public Class Geometry2DLineStrip
    Inherits Geometry2DItemBase

#Region "Constructors"
    Public Sub New(ByVal vertexArray As Double(), ByVal featureArray As Int32())
        MyBase.New(vertexArray, featureArray)

    End Sub

    Public Sub New(ByVal vertexArray As Double(), ByVal featureArray As Int32(), ByVal AABB As AxisAlignedBoundingBox, longHashcode As Long)
        MyBase.New(vertexArray, featureArray, AABB, longHashcode)

    End Sub

    Friend Sub New(reader As StreamSectionReader)
        MyBase.New(reader)
    End Sub
#End Region

#Region "Streaming implementation"
    Friend Overrides ReadOnly Property StreamSectionType As Cube.SectionType
        Get
            Return Cube.SectionType.Geometry2DLineStrip
        End Get
    End Property

    Protected Overrides Sub AppendToStreamSectionInternal(section As StreamSectionWriter)
    End Sub
#End Region

End Class
End Namespace
