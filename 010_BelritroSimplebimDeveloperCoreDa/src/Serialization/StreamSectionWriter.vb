' Writes one length-prefixed section of a binary stream. The constructor writes a type byte and an
' 8-byte zero placeholder. The Write methods then append values through the shared BinaryWriter,
' storing strings as integer keys from the cube. EndSection seeks back to fill the placeholder
' with the body length and returns to the end. It must be the last call, since it clears the
' writer and cube.
Imports System.IO

Namespace Serialization
  Partial Public Class StreamSectionWriter
    Implements IDisposable

#Region " Private declarations "


    ''' <summary>
    ''' Stream position of the 8-byte length placeholder, just after the type byte.
    ''' </summary>
    Private headerLocation As Int64
    Private m_Writer As System.IO.BinaryWriter

    ' To detect redundant calls
    Private disposedValue As Boolean

#End Region

    Friend Sub New(ByVal type As Byte, ByVal cube As Belritro.Simplebim.Developer.Core.DataCube.Cube, ByVal writer As System.IO.BinaryWriter)
      Dim position As Int64

      Me.disposedValue = False
      Me.m_Cube = cube
      Me.m_Writer = writer

      Me.OutputWriter.Write(type)
      Me.headerLocation = writer.BaseStream.Position
      ' Int64 so the write takes exactly 8 bytes, which EndSection overwrites and subtracts.
      position = 0
      Me.OutputWriter.Write(position)
    End Sub

    Friend Sub EndSection()
      Dim position As Int64
      Dim num As Int64

      'Write the length of the section body in the location of the header.
      position = Me.m_Writer.BaseStream.Position
      ' Requires a seekable base stream.
      Me.OutputWriter.BaseStream.Seek(Me.headerLocation, IO.SeekOrigin.Begin)

      ' Write the section size in the header.
      num = position - Me.headerLocation - 8
      Me.OutputWriter.Write(num)

      ' Seek back to where we started.
      Me.OutputWriter.BaseStream.Seek(position, IO.SeekOrigin.Begin)

      ' Any later Write call fails, because OutputWriter now returns Nothing.
      Me.m_Writer = Nothing
      Me.m_Cube = Nothing
    End Sub

    Friend ReadOnly Property OutputWriter() As System.IO.BinaryWriter
      Get
        Return Me.m_Writer
      End Get
    End Property

#Region " Methods for writing intrinsic values "


    Friend Sub WriteCoupledString(ByVal value As String)
      ' Only the 4-byte key is written, so reading needs the same cube's string table.
      Dim num As Integer = Me.m_Cube.GetStringKey(value)

      Me.OutputWriter.Write(num)
    End Sub

    Friend Sub WriteInt32(ByVal value As Integer)
      Me.OutputWriter.Write(value)
    End Sub

    Friend Sub WriteInt64(ByVal value As Int64)
      Me.OutputWriter.Write(value)
    End Sub

    Friend Sub WriteDouble(ByVal value As Double)
      Me.OutputWriter.Write(value)
    End Sub

    ''' <summary>
    ''' An Int32 count, then the values (Nothing writes a count of 0); read back by ReadInt32Array.
    ''' </summary>
    Friend Sub WriteInt32Array(ByVal values() As Integer)
      Me.OutputWriter.Write(If(values Is Nothing, 0, values.Length))
      If values IsNot Nothing Then
        For Each value As Integer In values
          Me.OutputWriter.Write(value)
        Next
      End If
    End Sub

    ''' <summary>
    ''' An Int32 count, then the values (Nothing writes a count of 0); read back by ReadDoubleArray.
    ''' </summary>
    Friend Sub WriteDoubleArray(ByVal values() As Double)
      Me.OutputWriter.Write(If(values Is Nothing, 0, values.Length))
      If values IsNot Nothing Then
        For Each value As Double In values
          Me.OutputWriter.Write(value)
        Next
      End If
    End Sub

    Friend Sub WriteByteArray(ByVal arrayValue() As Byte)
      ' Raw bytes with no length prefix, unlike the array methods above, so the reader must know
      ' the length.
      Me.OutputWriter.Write(arrayValue)
    End Sub

    Friend Sub WriteByte(ByVal value As Byte)
      Me.OutputWriter.Write(value)
    End Sub

    Friend Sub WriteBoolean(ByVal value As Boolean)
      Me.OutputWriter.Write(value)
    End Sub

    Friend Sub WriteSingle(ByVal value As Single)
      Me.OutputWriter.Write(value)
    End Sub

    Friend Sub WriteUri(ByVal value As System.Uri)
      If value Is Nothing Then
        ' Nothing is stored as the key of the empty string.
        Me.WriteCoupledString(String.Empty)
        Return
      End If

      Me.WriteCoupledString(value.OriginalString)
    End Sub

    Friend Sub WriteColor(ByVal c As System.Drawing.Color)
      ' Three bytes only; alpha is not written.
      Me.WriteByte(c.R)
      Me.WriteByte(c.G)
      Me.WriteByte(c.B)
    End Sub

    Friend Sub WriteGuid(ByVal value As System.Guid)
      Me.WriteCoupledString(value.ToString)
    End Sub

    Friend Sub WriteContiguousMemoryStream(ByVal Value As ContiguousMemoryStream)
      Dim Buffer As ArraySegment(Of Byte) = Nothing

      ' Otherwise GetBuffer would include unused bytes past Length, so ToArray copies just the
      ' used part.
      If Value.Capacity <> Value.Length Then
        Me.WriteByteArray(Value.ToArray())
        Return
      End If

      If Not Value.TryGetBuffer(Buffer) Then
        Me.WriteByteArray(Value.ToArray())
        Return
      End If

      ' Capacity equals Length here, so the internal buffer is written without copying.
      Me.WriteByteArray(Value.GetBuffer())
    End Sub

#End Region


#Region " IDisposable "


#End Region

  End Class
End Namespace
