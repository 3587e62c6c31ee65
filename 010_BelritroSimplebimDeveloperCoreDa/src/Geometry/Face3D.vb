Imports System.IO
Imports Belritro.Simplebim.Developer.Core.Math.Double

Namespace Geometry
''' <summary>
''' Structure containing the faceBounds of the item.
''' </summary>
<Obsolete("This class is obsolete because it uses Single values, only Double values must be used.")>
Public Structure Face3D

#Region "Fields"

    ''' <summary>
    ''' FaceBounds of the Face.
    ''' </summary>
    Private _FaceBounds As List(Of FaceBound3D)

#End Region 'Fields

#Region "Instance Constructor(s)"

    ''' <summary>
    ''' Allocating and initializing a new structure with the given values.
    ''' </summary>
    ''' <param name="faceBounds">FaceBounds of the face.</param>
    <CodeAnalysis.SuppressMessage("Performance", "CA1811:Avoid uncalled private code", Justification:="")>
    Public Sub New(faceBounds As List(Of FaceBound3D))
        ' Shares the caller's list rather than copying it.
        Me._FaceBounds = faceBounds
    End Sub

#End Region 'Instance	Constructor(s)

#Region "Instance Properties"

    ''' <summary>
    ''' FaceBounds of the Face.
    ''' </summary>
    <CodeAnalysis.SuppressMessage("Performance", "CA1811:Avoid uncalled private code", Justification:="")>
    Public ReadOnly Property FaceBounds As List(Of FaceBound3D)
        Get
            ' A default structure has no list. This makes it read as empty and write a bound count
            ' of 0.
            If Me._FaceBounds Is Nothing Then Me._FaceBounds = New List(Of FaceBound3D)
            Return Me._FaceBounds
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
        ' Layout is an Int32 bound count, then each bound in turn, each reading its own type,
        ' orientation and points. A negative count throws in the List constructor.
        Dim faceBoundCount As Integer = reader.ReadInt32()
        Me._FaceBounds = New List(Of FaceBound3D)(faceBoundCount)

        Dim index As Integer = 1
        Dim count As Integer = faceBoundCount

        While index <= count

            Me._FaceBounds.Add(New FaceBound3D(reader))

            index += 1
        End While
    End Sub

    ''' <summary>
    ''' Appends structure data in a binary stream.
    ''' </summary>
    ''' <param name="writer">Binary writer.</param>
    <CodeAnalysis.SuppressMessage("Performance", "CA1811:Avoid uncalled private code", Justification:="")>
    Public Sub AppendToBinaryStream(writer As BinaryWriter)
        ' Using FaceBounds lets a default face write 0 instead of failing on Nothing.
        Dim count As Integer = Me.FaceBounds.Count
        writer.Write(count)

        For Each faceBound As FaceBound3D In Me.FaceBounds

            faceBound.AppendToBinaryStream(writer)
        Next
    End Sub

#End Region 'Instance Methods
End Structure
End Namespace
