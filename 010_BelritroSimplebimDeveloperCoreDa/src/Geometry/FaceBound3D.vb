Imports System.IO
Imports Belritro.Simplebim.Developer.Core.Math.Double

Namespace Geometry
''' <summary>
''' A structure that contains the points of an outer or inner faceBound.
''' </summary>
<Obsolete("This class is obsolete because it uses Single values, only Double values must be used.")>
Public Structure FaceBound3D

#Region "Fields"

    ''' <summary>
    ''' List of the points of a faceBound. The last point equals the first point.
    ''' </summary>
    Private _Points As List(Of Point3D)

    ''' <summary>
    ''' Orientation of the faceBound. Is it follows the right-hand rule (Boost.Geometry)? 
    ''' If true, the faceBound follows the rule. If false, ot marks the end of a hole in a surface.
    ''' </summary>
    Private _Orientation As Boolean

    ''' <summary>
    ''' If the faceBound is an outer or an inner boundary.
    ''' </summary>
    Private _BoundaryType As GeometryType

#End Region 'Fields

#Region "Instance Constructor(s)"

    ''' <summary>
    ''' Allocating and initializing a new structure with the given values.
    ''' </summary>
    ''' <param name="points">List of the points of the faceBound.</param>
    ''' <param name="orientation">Orientation of the faceBound.</param>
    ''' <param name="boundaryType">If the faceBound is an outer or an inner boundary.</param>
    <CodeAnalysis.SuppressMessage("Performance", "CA1811:Avoid uncalled private code", Justification:="")>
    Public Sub New(points As List(Of Point3D), orientation As Boolean, boundaryType As GeometryType)
        ' The list is a reference, so this structure shares it with the caller. Later changes to
        ' that list show up here and in what gets written.
        Me._Points = points
        Me._Orientation = orientation
        Me._BoundaryType = boundaryType
    End Sub

#End Region 'Instance	Constructor(s)

#Region "Instance Properties"

    ''' <summary>
    ''' List of the points of the FaceBound.
    ''' </summary>
    <CodeAnalysis.SuppressMessage("Performance", "CA1811:Avoid uncalled private code", Justification:="")>
    Public ReadOnly Property Points As List(Of Point3D)
        Get
            ' A default structure has no list, so one is created on first use. A default instance
            ' reads as empty and writes a point count of 0. Being a structure, only the copy this
            ' is read from gets the list.
            If Me._Points Is Nothing Then Me._Points = New List(Of Point3D)
            Return Me._Points
        End Get
    End Property

    ''' <summary>
    ''' Is it follows the right-hand rule (Boost.Geometry)? If true, the faceBound follows the rule. If false, ot marks the end of a hole in a surface.
    ''' </summary>
    <CodeAnalysis.SuppressMessage("Performance", "CA1811:Avoid uncalled private code", Justification:="")>
    Public ReadOnly Property Orientation As Boolean
        Get
            Return Me._Orientation
        End Get
    End Property

    ''' <summary>
    ''' Is the faceBound is an outer or an inner boundary.
    ''' </summary>
    <CodeAnalysis.SuppressMessage("Performance", "CA1811:Avoid uncalled private code", Justification:="")>
    Public ReadOnly Property BoundaryType As GeometryType
        Get
            Return Me._BoundaryType
        End Get
    End Property

#End Region 'Instance Properties

#Region "Instance Methods"

    ''' <summary>
    ''' Allocating and initializing a new structure sourced from binary stream.
    ''' </summary>
    ''' <param name="reader">Binary reader.</param>
    <CodeAnalysis.SuppressMessage("Performance", "CA1811:Avoid uncalled private code", Justification:="")>
    Public Sub New(reader As BinaryReader)
        ' Read order must match AppendToBinaryStream: type byte, orientation, Int32 point count,
        ' then each point read by Point3D from the same reader.
        Me._BoundaryType = CType(reader.ReadByte(), GeometryType)
        Me._Orientation = reader.ReadBoolean()

        ' A negative count makes the List constructor throw. A count of 0 gives an empty list and
        ' no points are read.
        Dim pointCount As Integer = reader.ReadInt32()
        Me._Points = New List(Of Point3D)(pointCount)

        Dim index As Integer = 1
        Dim count As Integer = pointCount

        While index <= count

            Me._Points.Add(New Point3D(reader))

            index += 1
        End While
    End Sub

    ''' <summary>
    ''' Appends structure data in a binary stream.
    ''' </summary>
    ''' <param name="writer">Binary writer.</param>
    <CodeAnalysis.SuppressMessage("Performance", "CA1811:Avoid uncalled private code", Justification:="")>
    Public Sub AppendToBinaryStream(writer As BinaryWriter)
        ' The boundary type must fit in one byte (0 to 255) for CByte. Fields are written in the
        ' order the reader expects.
        writer.Write(CByte(Me._BoundaryType))
        writer.Write(Me._Orientation)
        ' Going through Points means a default instance writes a count of 0 instead of failing on
        ' Nothing.
        Dim count As Integer = Me.Points.Count
        writer.Write(count)

        ' Points are written as held. A closing point equal to the first is neither added nor
        ' checked.
        For Each point As Point3D In Me.Points

            point.AppendToBinaryStream(writer)
        Next
    End Sub

#End Region 'Instance Methods
End Structure
End Namespace
