' Holds a boundary representation as a list of Feature3D values and moves it to and from a
' count-prefixed binary layout: an Int32 feature count followed by each feature's own serialized
' bytes. Both stream-based constructors funnel into _CTOR, and GetAsBinary wraps
' AppendToBinaryStream, so reading and writing share one layout that must change together.
Imports system.Runtime.CompilerServices
Imports Belritro.simplebim.Developer.Core.DataCube.Geometry

Namespace Geometry
Public Structure Brep3D

    Public Sub New(features As List(Of Feature3D))
        ' The list is stored, not copied, so later changes to the caller's list show up in
        ' Features.
        _features = features
    End Sub

    Private _features As List(Of Feature3D)

    Public ReadOnly Property Features As List(Of Feature3D)
        Get
            ' A default-valued structure has no list, and creating one here lets
            ' AppendToBinaryStream write it as zero features.
            If _features Is Nothing Then
                _features = New List(Of Feature3D)
            End If
            Return _features
        End Get
    End Property

#Region "CTOR and DTOR"

    <MethodImpl(MethodImplOptions.NoInlining)> Public Sub New(ByVal reader As IO.BinaryReader)
        _CTOR(reader)
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)> Public Sub New(ByVal bytes As Collections.ContiguousByteArray)
        Dim br As IO.BinaryReader
        Dim fs As IO.MemoryStream = bytes.GetStream
        br = New IO.BinaryReader(fs)

        _CTOR(br)
        br = Nothing
        fs = Nothing
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)> Private Sub _CTOR(ByVal reader As IO.BinaryReader)
        Dim numberOfFeaturesToRead As Int32 = reader.ReadInt32
        _features = New List(Of Feature3D)(InitialCapacity(numberOfFeaturesToRead, reader))
        For j As Int32 = 1 To numberOfFeaturesToRead
            _features.Add(New Feature3D(reader))
        Next
    End Sub

    ''' <summary>
    ''' Rejects a negative count. On a seekable stream it caps capacity at the bytes left, so a
    ''' count of 1,000,000 with 40 bytes remaining reserves only 40 slots; otherwise it reserves
    ''' none and the list grows as features are read.
    ''' </summary>
    Private Shared Function InitialCapacity(ByVal count As Int32, ByVal reader As IO.BinaryReader) As Int32
        If count < 0 Then Throw New IO.InvalidDataException()
        Dim stream As IO.Stream = reader.BaseStream
        If stream IsNot Nothing AndAlso stream.CanSeek Then
            Return CInt(Global.System.Math.Min(CLng(count), Global.System.Math.Max(0L, stream.Length - stream.Position)))
        End If
        Return 0
    End Function

#End Region

    <MethodImpl(MethodImplOptions.NoInlining)> Public Sub AppendToBinaryStream(ByVal writer As IO.BinaryWriter)
        writer.Write(Me.Features.Count)
        For Each feature In Features
            feature.AppendToBinaryStream(writer)
        Next
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)> Public Function GetAsBinary(cube As Cube) As DataCube.Collections.ContiguousByteArray
        Dim bw As IO.BinaryWriter
        Dim fs As New DataCube.Serialization.ContiguousMemoryStream
        bw = New IO.BinaryWriter(fs)
        AppendToBinaryStream(bw)
        Return New DataCube.Collections.ContiguousByteArray(fs)
    End Function

End Structure
End Namespace
