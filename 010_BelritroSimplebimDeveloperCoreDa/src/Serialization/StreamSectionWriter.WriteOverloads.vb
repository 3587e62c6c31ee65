' Writes typed values into one section of a binary stream and finishes that section by filling in
' its length. Nested sections share the parent's writer and cube, so their bytes land inside the
' parent's section. Strings go either inline or as integer keys from the cube, and Uri and Guid
' values always go as keys. Values are written first, then Close (directly or through Dispose)
' patches the 8-byte length at headerLocation and returns to the end of the data.
Imports System.IO

Namespace Serialization

    Partial Public Class StreamSectionWriter


#Region "  MEMBER VARIABLES  "

        Private m_Cube As Cube

#End Region


#Region "  CONSTRUCTORS  "

        ''' <summary>
        ''' Opens a section inside the parent's section, in the same stream; Close ends it.
        ''' </summary>
        Friend Sub New(ByVal type As Byte, ByVal parent As StreamSectionWriter)
            ' The child starts at the shared stream's current position, so its bytes count toward
            ' the parent's length when the parent closes.
            Me.New(type, parent.m_Cube, parent.m_Writer)
        End Sub

#End Region


#Region "  FRIEND METHODS  "

        Friend Sub Close()

            Dim dataEnd As Long
            Dim sectionLength As Long

            With m_Writer.BaseStream
                dataEnd = .Position
                ' Going back lets the length at headerLocation be overwritten once the data size
                ' is known.
                .Seek(headerLocation, IO.SeekOrigin.Begin)
            End With

            ' Excludes the 8-byte length field itself; the type byte lies before headerLocation. Example:
            ' headerLocation 100, dataEnd 150 gives 42.
            sectionLength = dataEnd - headerLocation - 8

            m_Writer.Write(sectionLength)
            ' Returning to dataEnd makes the parent's later writes follow this section instead of
            ' overwriting it.
            m_Writer.BaseStream.Seek(dataEnd, IO.SeekOrigin.Begin)

            ' Any write after Close fails on the cleared writer.
            m_Writer = Nothing
            m_Cube = Nothing

        End Sub

#End Region


#Region "  INTERNAL METHODS  "

        Friend Sub WriteString(ByVal a_Value As String)

            If a_Value Is Nothing Then

                ' Null and empty both become an empty length-prefixed string, so a reader cannot
                ' tell them apart.
                m_Writer.Write(String.Empty)

            Else

                m_Writer.Write(a_Value)

            End If

        End Sub

        Friend Sub WriteStringList(ByVal a_Value As String)

            '// Convert to a string ID
            Dim stringId As Integer = m_Cube.GetStringKey(a_Value)
            ' A 4-byte key is stored in place of the text, so reading it back needs the same
            ' cube's string table.
            m_Writer.Write(stringId)

        End Sub

        Friend Sub Write(ByVal a_Value As Integer)

            m_Writer.Write(a_Value)

        End Sub


        Friend Sub Write(ByVal a_Value As Long)

            m_Writer.Write(a_Value)

        End Sub

        Friend Sub Write(ByVal a_Value As Double)

            m_Writer.Write(a_Value)

        End Sub

        Friend Sub Write(ByVal a_Value As Byte())

            ' BinaryWriter writes the raw bytes without a count, so the reader must know the
            ' length from elsewhere.
            m_Writer.Write(a_Value)

        End Sub


        Friend Sub Write(ByVal a_Value As Byte)

            m_Writer.Write(a_Value)

        End Sub

        Friend Sub Write(ByVal a_Value As Boolean)

            m_Writer.Write(a_Value)

        End Sub


        Friend Sub Write(ByVal a_Value As Single)

            m_Writer.Write(a_Value)

        End Sub


        Friend Sub Write(ByVal a_Value As Uri)

            If a_Value Is Nothing Then
                WriteStringList(String.Empty)
            Else
                WriteStringList(a_Value.OriginalString)
            End If

        End Sub


        Friend Sub Write(ByVal a_Value As Drawing.Color)

            ' Only red, green and blue are stored, so alpha is dropped.
            Write(a_Value.R)
            Write(a_Value.G)
            Write(a_Value.B)

        End Sub


        Friend Sub Write(ByVal a_Value As Guid)

            WriteStringList(a_Value.ToString())

        End Sub


        Friend Sub Write(ByVal a_Value As ContiguousMemoryStream)

            Dim segment As ArraySegment(Of Byte)

            ' When capacity exceeds length, the raw buffer would carry unused trailing bytes, so
            ' only the ToArray result is written.
            If a_Value.Capacity <> a_Value.Length Then

                Write(a_Value.ToArray())

            ElseIf a_Value.TryGetBuffer(segment) Then

                Write(a_Value.GetBuffer())

            Else

                Write(a_Value.ToArray())

            End If

        End Sub

#End Region


#Region "  PROPERTIES  "

        Friend ReadOnly Property BinaryWriter As System.IO.BinaryWriter
            Get
                Return m_Writer
            End Get
        End Property


#End Region


#Region "  IDisposable Support  "

        Protected Overridable Sub Dispose(disposing As Boolean)

            If Not Me.disposedValue Then
                ' A section still open ends here (Cube.GetStream ends its sections by disposing them).
                If m_Writer IsNot Nothing Then Close()
            End If

            ' The flag is set after the first call, so a second Dispose does not call Close again.
            Me.disposedValue = True

        End Sub


        Public Sub Dispose() Implements IDisposable.Dispose

            Dispose(True)

        End Sub

#End Region


    End Class

End Namespace
