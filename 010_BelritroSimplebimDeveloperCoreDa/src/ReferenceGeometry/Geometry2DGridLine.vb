Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace ReferenceGeometry

    Public Class Geometry2DGridLine : Inherits Geometry2DItemBase

#Region "Constructors"

        ' Written for part 010 from Geometry2DNodeCollection's and ReferenceGeometryCollection's
        ' calls (the first commit holds none); as Geometry2DLineStrip's, with the label.

        Public Sub New(ByVal label As String, ByVal vertexArray As Double(), ByVal featureArray As Integer())
            MyBase.New(vertexArray, featureArray)
            _Label = label
        End Sub

        Public Sub New(ByVal label As String, ByVal vertexArray As Double(), ByVal featureArray As Integer(), ByVal AABB As AxisAlignedBoundingBox, ByVal longHashcode As Long)
            MyBase.New(vertexArray, featureArray, AABB, longHashcode)
            _Label = label
        End Sub

        ''' <summary>
        ''' Reads what AppendToStreamSection writes: the item data, then the label.
        ''' </summary>
        Friend Sub New(ByVal reader As StreamSectionReader)
            MyBase.New(reader)
            _Label = reader.ReadString()
        End Sub

#End Region

#Region "Properties"

#Region "Label"

        ''' <summary>
        '''  Gets the label for this reference geometry line.
        ''' </summary>
        Public ReadOnly Property Label As String

#End Region

#Region "StreamSectionType"

        ''' <summary>
        ''' Gets this object's type for serialization to the <see cref="Cube"/> file format.
        ''' </summary>
        Friend Overrides ReadOnly Property StreamSectionType As Cube.SectionType
            Get
                ' The section type written for this item must match the one a reader expects for
                ' grid lines, or the label cannot be read back.
                Return DataCube.Cube.SectionType.Geometry2DGridLine
            End Get
        End Property

#End Region

#End Region

#Region "Serialization"

        ''' <summary>
        ''' Appends the serialized object data to an section of the <see cref="Cube"/> file.
        ''' </summary>
        ''' <param name="section">The <see cref="StreamSectionWriter"/> to append to.</param>
        Protected Overrides Sub AppendToStreamSectionInternal(section As StreamSectionWriter)
            ' This override appends only the label, taken from the backing field of Label. A
            ' reader of this section must read this string at the same point in the stream.
            section.WriteString(_label)
        End Sub

#End Region

    End Class

End Namespace
