Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Imports System.Collections.ObjectModel

Namespace ReferenceGeometry

    ''' <summary>
    ''' Describes a pattern consists of visible and hidden segments.
    ''' </summary>
    Public Class Line2DPattern
        Implements IEquatable(Of Line2DPattern)

        Private _segments As List(Of Line2DPatternSegment)

        ''' <summary>
        ''' Create a pattern of a single segment.
        ''' </summary>
        ''' <param name="visible">a value of visible part.</param>
        ''' <param name="hidden">a value of hidden part.</param>
        Public Sub New(ByVal visible As Double, ByVal hidden As Double)
            _segments = New List(Of Line2DPatternSegment)(1)
            _segments.Add(New Line2DPatternSegment(visible, hidden))
        End Sub

        ''' <summary>
        ''' Create a pattern of a single segment.
        ''' </summary>
        ''' <param name="segment">a sengment of pattern.</param>
        Public Sub New(ByVal segment As Line2DPatternSegment)
            _segments = New List(Of Line2DPatternSegment)(1)
            _segments.Add(segment)
        End Sub

        ''' <summary>
        ''' Create a pattern as a list of segments.
        ''' </summary>
        ''' <param name="pattern">A list of segmens.</param>
        Public Sub New(ByVal pattern As IEnumerable(Of Line2DPatternSegment))
            MyBase.New()
            ' The segments are copied into a new list, so later changes to the passed sequence do
            ' not alter this pattern.
            _segments = New List(Of Line2DPatternSegment)(pattern)
        End Sub

        ''' <summary>
        ''' Reads the layout Serialize writes: a segment count, then a visible and a hidden length
        ''' for each segment. The two must change together.
        ''' </summary>
        Friend Sub New(ByVal reader As StreamSectionReader)
            MyBase.New()
            Dim count As Integer = reader.ReadInt32()
            _segments = New List(Of Line2DPatternSegment)(count)
            For i As Integer = 0 To count - 1
                ' Visual Basic evaluates arguments left to right, so the first value read becomes
                ' Visible and the second Hidden, matching the order Serialize writes them.
                _segments.Add(New Line2DPatternSegment(reader.ReadDouble(), reader.ReadDouble()))
            Next
        End Sub

        ''' <summary>
        ''' Gets a list of patterns segments.
        ''' </summary>
        Public ReadOnly Property Pattern() As ReadOnlyCollection(Of Line2DPatternSegment)
            Get
                ' Callers get a read-only wrapper and cannot add or remove segments.
                Return _segments.AsReadOnly()
            End Get
        End Property

        ''' <summary>
        ''' Every branch sets pattern to -1.0 and scale to 1.0, so any segment list, including an
        ''' empty one, is reported as a solid line.
        ''' </summary>
        Public Sub GetPatternAsDoubles(ByRef pattern As Double, ByRef scale As Double)
            If _segments.Count = 0 Then
                pattern = -1.0
                scale = 1.0
            ElseIf _segments.Count = 1 Then
                Dim segment As Line2DPatternSegment = _segments(0)
                If segment.IsSolid Then ' if solid line
                    pattern = -1.0
                    scale = 1.0
                Else
                    pattern = -1.0
                    scale = 1.0
                End If
            Else
                pattern = -1.0
                scale = 1.0
            End If
        End Sub

        Friend Sub Serialize(ByVal writer As StreamSectionWriter)
            ' The count goes first so the reader can size its list before reading the pairs.
            writer.WriteInt32(_segments.Count)
            For Each segment As Line2DPatternSegment In _segments
                writer.WriteDouble(segment.Visible)
                writer.WriteDouble(segment.Hidden)
            Next
        End Sub

        Public Overloads Function Equals(other As Line2DPattern) As Boolean Implements IEquatable(Of Line2DPattern).Equals
            ' Segments are compared in order, so the same segments in a different order make
            ' unequal patterns.
            If other Is Nothing Then Return False
            If _segments.Count <> other._segments.Count Then Return False
            For i As Integer = 0 To _segments.Count - 1
                If Not _segments(i).Equals(other._segments(i)) Then Return False
            Next
            Return True
        End Function
    End Class

    ''' <summary>
    ''' Describes a segment of line pattern.
    ''' </summary>
    Public Structure Line2DPatternSegment
        Implements IEquatable(Of Line2DPatternSegment)

        Private _visible As Double
        Private _hidden As Double

        ''' <summary>
        ''' Constructs a segment of a line pattern.
        ''' </summary>
        ''' <param name="visible">Length of visible part of segments</param>
        ''' <param name="hidden">Length of hidden part of segments</param>
        Public Sub New(ByVal visible As Double, ByVal hidden As Double)
            _visible = visible
            _hidden = hidden
        End Sub

        Public ReadOnly Property IsSolid() As Boolean
            Get
                ' Any segment with a zero hidden length counts as solid, whatever its visible
                ' length.
                Return _hidden = 0.0
            End Get
        End Property

        Public ReadOnly Property VisibleIsDot() As Boolean
            Get
                Return _visible = 0.0
            End Get
        End Property

        Public ReadOnly Property Visible() As Double
            Get
                Return _visible
            End Get
        End Property

        Public ReadOnly Property Hidden() As Double
            Get
                Return _hidden
            End Get
        End Property

        Public Overloads Function Equals(other As Line2DPatternSegment) As Boolean Implements IEquatable(Of Line2DPatternSegment).Equals
            ' Both lengths are compared as exact doubles, with no tolerance.
            Return _visible = other._visible AndAlso _hidden = other._hidden
        End Function
    End Structure

End Namespace
