' Represents one surface of a prism side. It ties a bounding element to the reference faces that
' go with it and to a matrix into the space coordinate system, and it derives a placement from
' that matrix once, at construction. CreateGeometry turns the first face's 2D outline, optionally
' with its holes, into an extruded actor through PrismHelpers. Identity and ordering go by key
' only. Disposal takes the surface out of its owning collection through DoRemove and disposes the
' bounding element, so removing through the collection and disposing directly have the same
' effect.
Imports System.ComponentModel
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Math.Double

Namespace BoundedPrismModel
    <DebuggerDisplay("{DebuggerDisplayValue}")>
    Public Class PrismSideSurface
        Implements IDisposable
        Implements IEquatable(Of PrismSideSurface)
        Implements IComparable(Of PrismSideSurface)


        ''' <summary>
        ''' Prism and PrismSide go through this owner, so they need it to be set; Dispose clears it.
        ''' </summary>
        Private _parent As PrismSideSurfaceCollection


        Private ReadOnly _key As PrismSideSurfaceKey
        Private _boundingElement As BoundingElement
        Private ReadOnly _position As Placement3D
        Private ReadOnly _faces As List(Of ReferenceGeometry.Face)
        Private ReadOnly _toSpaceCoordinateSystemMatrix As Matrix4

        Friend Sub New(parent As PrismSideSurfaceCollection, key As PrismSideSurfaceKey, boundingElement As BoundingElement, faces As List(Of ReferenceGeometry.Face), toSpaceCoordinateSystemMatrix As Matrix4)
            _parent = parent
            _key = key
            _boundingElement = boundingElement
            ' The bounding element is told which surface it belongs to, which links the two both
            ' ways.
            _boundingElement.SetPrismSideSurface(Me)
            _toSpaceCoordinateSystemMatrix = toSpaceCoordinateSystemMatrix


            ' The placement is read from fixed matrix slots: 12 to 14 for the origin, 8 to 10 for
            ' the reference direction, and 0 to 2 for the axis. With an identity matrix this gives
            ' origin (0,0,0), reference direction (0,0,1) and axis (1,0,0).
            Dim origin = New Position3DDouble(toSpaceCoordinateSystemMatrix.Get(12), toSpaceCoordinateSystemMatrix.Get(13), toSpaceCoordinateSystemMatrix.Get(14))
            Dim refDirection = New Direction3D(toSpaceCoordinateSystemMatrix.Get(8), toSpaceCoordinateSystemMatrix.Get(9), toSpaceCoordinateSystemMatrix.Get(10))
            Dim axis = New Direction3D(toSpaceCoordinateSystemMatrix.Get(0), toSpaceCoordinateSystemMatrix.Get(1), toSpaceCoordinateSystemMatrix.Get(2))

            _position = New Placement3D(origin, refDirection, axis)

            _faces = faces

        End Sub

        Public ReadOnly Property Key As PrismSideSurfaceKey
            Get
                Return _key
            End Get
        End Property

        Public ReadOnly Property Prism As Prism
            Get
                Return _parent.PrismSide.Prism
            End Get
        End Property

        Public ReadOnly Property PrismSide As PrismSide
            Get
                Return _parent.PrismSide
            End Get
        End Property

        Public ReadOnly Property BoundingElement As BoundingElement
            Get
                Return _boundingElement
            End Get
        End Property

        Public ReadOnly Property Position As Placement3D
            Get
                Return _position
            End Get
        End Property

        Public ReadOnly Property Faces As List(Of ReferenceGeometry.Face)
            Get
                Return _faces
            End Get
        End Property

        ''' <summary>
        ''' Returns the first face, and throws ArgumentOutOfRangeException if the list is empty.
        ''' </summary>
        Public ReadOnly Property Face As ReferenceGeometry.Face
            Get
                Return _faces(0)
            End Get
        End Property

        Public ReadOnly Property ToSpaceCoordinateSystemMatrix As Matrix4
            Get
                Return _toSpaceCoordinateSystemMatrix
            End Get
        End Property

        Public Sub CreateGeometry(modelview As DataModelView.ModelView, owlModel As Long, extrusion As Double, decimals As Integer, createOpenings As Boolean, actorMatrix As Matrix4, ByRef actor As Actor3D)

            Dim model = modelview.Model

            Dim outerBoundaries2D() As Double
            Dim holesOuterBoundaries2D As Double() = Nothing
            Dim holesFirstIndex As Long() = Nothing
            ' Only the first face is used, even when Faces holds more than one.
            outerBoundaries2D = _faces(0).OuterBoundaries2D
            If createOpenings Then
                ' Holes are requested only when openings are wanted; if none are filled in, both
                ' arrays stay Nothing and the prism is built without holes.
                _faces(0).TryGetInnerBoundariesArray2D(holesOuterBoundaries2D, holesFirstIndex)
            End If

            Dim polygonActor As Actor3D = Nothing
            ' actor is assigned only on success; when creation fails, it keeps the value the
            ' caller passed in.
            If PrismHelpers.TryCreateGeometry(model, owlModel, decimals, extrusion, outerBoundaries2D, holesOuterBoundaries2D, holesFirstIndex, polygonActor) Then
                polygonActor.SetTransformationMatrix(actorMatrix.Get)
                actor = polygonActor
            End If
        End Sub

        Friend Function GetPolygonString() As String
            Dim ret As String = String.Empty
            ' Unlike CreateGeometry, this walks every face and writes each point of its 3D outer
            ' boundary as one tab-separated line.
            For Each face As ReferenceGeometry.Face In _faces
                Dim i As Integer = 0
                ' OuterBoundaries holds flat x, y, z triples, so a length of 6 yields two lines; a
                ' length that is not a multiple of three would read past the end.
                Do While i < face.OuterBoundaries.Length
                    ret &= face.OuterBoundaries(i).ToString & vbTab & face.OuterBoundaries(i + 1).ToString & vbTab & face.OuterBoundaries(i + 2).ToString & vbTab & Environment.NewLine
                    i += 3
                Loop
            Next
            Return ret
        End Function
#Region "Equality test"

        Public Overloads Function Equals(other As PrismSideSurface) As Boolean Implements IEquatable(Of PrismSideSurface).Equals
            ' Two surfaces are equal when their keys match, whatever their faces or bounding
            ' elements.
            Return Key.Equals(other.Key)
        End Function

        Public Overloads Function CompareTo(other As PrismSideSurface) As Integer Implements IComparable(Of PrismSideSurface).CompareTo
            Return Key.CompareTo(other.Key)
        End Function

#End Region

        <EditorBrowsable(EditorBrowsableState.Never)>
        Public ReadOnly Property DebuggerDisplayValue As String
            Get
                ' The Try keeps the debugger display from failing, for example after Dispose has
                ' set _boundingElement to Nothing.
                Try
                    Return $"{_key} ({_boundingElement.Type.ToString()})"
                Catch ex As Exception
                    Return ex.Message
                End Try
            End Get
        End Property

#Region "IDisposable Support"
        Private disposedValue As Boolean ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not disposedValue Then
                If disposing Then
                    ' DoRemove is used rather than Remove, because Remove itself calls Dispose;
                    ' the parent link is then cleared so the surface no longer reaches its side.
                    If _parent IsNot Nothing Then
                        _parent.DoRemove(Me)
                        _parent = Nothing
                    End If
                    If _boundingElement IsNot Nothing Then
                        _boundingElement.Dispose()
                        _boundingElement = Nothing
                    End If

                End If
            End If
            ' Set even when disposing is False, so later calls do nothing.
            disposedValue = True
        End Sub


        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
        End Sub
#End Region

    End Class
End Namespace
