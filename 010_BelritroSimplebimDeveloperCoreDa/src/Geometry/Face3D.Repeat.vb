' Represents a face as a list of FaceBound3D values, stored in binary as an Int32 bound count
' followed by each bound's serialized bytes. The reader constructor and AppendToBinaryStream
' mirror each other. FaceBounds lazily supplies an empty list, so a default structure writes a
' count of zero.
Imports System.Runtime.CompilerServices
Imports Belritro.simplebim.Developer.Core.DataCube.Geometry

Namespace Geometry
Public Structure Face3D

    Public Sub New(faceBounds As List(Of FaceBound3D))
        _faceBounds = faceBounds
    End Sub

    Private _faceBounds As List(Of FaceBound3D)
    Public ReadOnly Property FaceBounds As List(Of FaceBound3D)
        Get
            If _faceBounds Is Nothing Then
                _faceBounds = New List(Of FaceBound3D)
            End If
            Return _faceBounds
        End Get
    End Property

#Region "CTOR and DTOR"

    <MethodImpl(MethodImplOptions.NoInlining)> Public Sub New(ByVal reader As IO.BinaryReader)
        Dim faceBoundCount As Int32 = reader.ReadInt32
        _faceBounds = New List(Of FaceBound3D)(InitialCapacity(faceBoundCount, reader))
        ' Each FaceBound3D consumes its own bytes from the reader in turn, and a count of zero
        ' reads nothing further.
        For i As Int32 = 1 To faceBoundCount
            _faceBounds.Add(New FaceBound3D(reader))
        Next
    End Sub

    Private Shared Function InitialCapacity(ByVal count As Int32, ByVal reader As IO.BinaryReader) As Int32
        ' A negative count is treated as corrupt data before any list is allocated.
        If count < 0 Then Throw New IO.InvalidDataException()
        Dim stream As IO.Stream = reader.BaseStream
        If stream IsNot Nothing AndAlso stream.CanSeek Then
            Return CInt(Global.System.Math.Min(CLng(count), Global.System.Math.Max(0L, stream.Length - stream.Position)))
        End If
        Return 0
    End Function

#End Region

    <MethodImpl(MethodImplOptions.NoInlining)> Public Sub AppendToBinaryStream(ByVal writer As IO.BinaryWriter)
        writer.Write(Me.FaceBounds.Count)
        For Each faceBound In FaceBounds
            faceBound.AppendToBinaryStream(writer)
        Next
    End Sub

End Structure
End Namespace
