Imports System.IO
Imports Belritro.Simplebim.Developer.Core.Math.Double

Namespace Geometry
''' <summary>
''' Structure containing the shells of a feature in case of an extended item.
''' </summary>
<Obsolete("This class is obsolete because it uses Single values, only Double values must be used.")>
Public Structure Feature3D

#Region "Fields"

    ''' <summary>
    ''' Shells of the feature.
    ''' </summary>
    Private _Shells As List(Of Shell3D)

    ''' <summary>
    ''' Stored as a single byte, written ahead of the shell count.
    ''' </summary>
    Private _ItemType As GeometryType

#End Region 'Fields

#Region "Instance Constructor(s)"

    ''' <summary>
    ''' Allocating and initializing a new structure with the given values.
    ''' </summary>
    ''' <param name="shells">Shells of the feature.</param>
    <CodeAnalysis.SuppressMessage("Performance", "CA1811:Avoid uncalled private code", Justification:="")>
    Public Sub New(shells As List(Of Shell3D), itemType As GeometryType)
        ' Shares the caller's list rather than copying it.
        Me._Shells = shells
        Me._ItemType = itemType
    End Sub

#End Region 'Instance	Constructor(s)

#Region "Instance Properties"

    <CodeAnalysis.SuppressMessage("Performance", "CA1811:Avoid uncalled private code", Justification:="")>
    Public ReadOnly Property ItemType As GeometryType
        Get
            Return Me._ItemType
        End Get
    End Property

    ''' <summary>
    ''' Shells of the feature.
    ''' </summary>
    <CodeAnalysis.SuppressMessage("Performance", "CA1811:Avoid uncalled private code", Justification:="")>
    Public ReadOnly Property Shells As List(Of Shell3D)
        Get
            ' A default structure has no list. This makes it read as empty and write a shell count
            ' of 0.
            If Me._Shells Is Nothing Then Me._Shells = New List(Of Shell3D)
            Return Me._Shells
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
        ' The item type byte comes first, then the Int32 shell count, matching
        ' AppendToBinaryStream. Each Shell3D reads its own data from the same reader, so the order
        ' must stay in step.
        Me._ItemType = CType(reader.ReadByte, GeometryType)

        Dim shellCount As Integer = reader.ReadInt32()
        Me._Shells = New List(Of Shell3D)(shellCount)

        Dim index As Integer = 1
        Dim count As Integer = shellCount

        While index <= count

            Me._Shells.Add(New Shell3D(reader))

            index += 1
        End While
    End Sub

    ''' <summary>
    ''' Appends structure data in a binary stream.
    ''' </summary>
    ''' <param name="writer">Binary writer.</param>
    <CodeAnalysis.SuppressMessage("Performance", "CA1811:Avoid uncalled private code", Justification:="")>
    Public Sub AppendToBinaryStream(writer As BinaryWriter)
        ' The item type must fit in one byte for CByte. It is written before the count because the
        ' reader takes it first.
        writer.Write(CByte(Me._ItemType))

        Dim shellCount As Integer = Me.Shells.Count
        writer.Write(shellCount)

        For Each shell As Shell3D In Me.Shells

            shell.AppendToBinaryStream(writer)
        Next
    End Sub

#End Region 'Instance Methods
End Structure
End Namespace
