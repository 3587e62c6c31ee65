' Wraps a text cell value and supplies its comparison, hashing, number and date conversion, and
' serialization. Equality, hashing and ordering all use Value, and only another StringValue can
' match or be compared. The date helpers screen by length, parse fixed positions and turn any
' parse failure into False, while the From methods write the same layout back. The section writer
' emits the text itself, but the contiguous stream writer emits Index instead, so Index must hold
' the intended value before that path runs.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace DataModel.CellValues
    Public NotInheritable Class StringValue
        Inherits CellValueSingle
        Implements IComparable(Of StringValue)

        Public ReadOnly Property Value As String

        Public Sub New(value As String)
            _Value = value
        End Sub

        ''' <summary>
        ''' Written by AppendToStream in place of the text; it defaults to 0 and nothing in this
        ''' class assigns it.
        ''' </summary>
        Public Property Index As Integer

        Public Overrides Function ToString() As String
            Return Value
        End Function

        Public Overrides Function ToDouble() As Double?
            Dim digit As Double
            ' Returns Nothing when the helper cannot parse the text, so callers must handle a
            ' missing number.
            If Application.TryGetDoubleFromString(Me.Value, digit) Then Return digit
            Return Nothing
        End Function

        Public Overrides ReadOnly Property Type As String
            Get
                Return "String"
            End Get
        End Property

        Public Overrides Function GetHashCode() As Integer
            Return Me.Value.GetHashCode()
        End Function

        ''' <summary>
        ''' Another cell type with the same text is not equal, so a StringValue never matches a
        ''' value of a different type.
        ''' </summary>
        Public Overrides Function Equals(other As CellValueBase) As Boolean
            If TypeOf (other) Is StringValue Then
                Return Me.Value = DirectCast(other, StringValue).Value
            Else
                Return False 'value may not be of the same type
            End If

        End Function


        Public Overrides ReadOnly Property DataType As ColumnType
            Get
                Return ColumnType.String
            End Get
        End Property

        Friend Overrides Sub AppendToStreamSection(ByVal writer As StreamSectionWriter, Optional prefixWithFieldCode As Boolean = True)
            If Not prefixWithFieldCode Then
                writer.WriteCoupledString(Value)
            Else
                ' The one-byte field code precedes the text only when requested, so a reader must
                ' know which form was written.
                writer.Write(CByte(11))
                writer.WriteCoupledString(Value)
            End If
        End Sub

        Friend Overrides Sub AppendToStream(stream As ContiguousMemoryStream, prefixWithFieldCode As Boolean)
            If Not prefixWithFieldCode Then
                stream.WriteInt32(Me.Index)
            Else
                stream.WriteByte(StreamFieldTypeCode.[String])
                stream.WriteInt32(Me.Index)
            End If
        End Sub

        Friend Overrides ReadOnly Property ValueInternal As Object
            Get
                Return Value
            End Get
        End Property

        Public Overrides ReadOnly Property IsEmpty As Boolean
            Get
                ' Whitespace-only text counts as empty, as do null and the empty string.
                Return String.IsNullOrWhiteSpace(Value)
            End Get
        End Property


        Public ReadOnly Property IsDateTime As Boolean
            Get
                Dim item = DateTime.MinValue
                If Not LookLike_ISO_DateTime() Then Return False
                Return TryGetDateTime(item)
            End Get
        End Property

        ''' <summary>
        ''' Only determines if it is in a correct format. A '1' will not identify
        ''' as a valid Date...
        ''' </summary>
        Private Function LookLike_ISO_DateTime() As Boolean
            If Me.Value Is Nothing Then Return False
            ' Only the length is checked; any 19-character text passes, and the real parse happens
            ' in TryGetDateTime.
            If Me.Value.Length = 19 Then Return True
            Return False
        End Function

        Public Function TryGetDateTime(ByRef item As DateTime) As Boolean
            If Not LookLike_ISO_DateTime() Then Return False
            Try
                item = ToDateTime()
                Return True
            Catch ex As Exception
                Return False
            End Try

        End Function

        Public Function ToDateTime() As DateTime
            ' Reads year, month, day, hour, minute and second from offsets 0, 5, 8, 11, 14 and 17;
            ' the characters at 4, 7, 10, 13 and 16 are skipped unchecked, so any separator is
            ' accepted.
            Return New DateTime(CInt(Value.Substring(0, 4)), CInt(Value.Substring(5, 2)), CInt(Value.Substring(8, 2)), CInt(Value.Substring(11, 2)), CInt(Value.Substring(14, 2)), CInt(Value.Substring(17, 2)))
        End Function


        Public Sub FromDateTime(item As DateTime)
            ' Writes the 19-character layout that ToDateTime reads back; fractions of a second are
            ' dropped.
            _Value = String.Format("{0}-{1}-{2}T{3}:{4}:{5}", item.Year.ToString("0000"), item.Month.ToString("00"), item.Day.ToString("00"), item.Hour.ToString("00"), item.Minute.ToString("00"), item.Second.ToString("00"))
        End Sub


        Public ReadOnly Property IsDate As Boolean
            Get
                Dim item = DateTime.MinValue
                If Not LookLike_ISO_Date() Then Return False
                Return TryGetDate(item)
            End Get
        End Property

        ''' <summary>
        ''' Only determines if string matches a correct format. A '1' will not
        ''' identify as a valid Date...
        ''' </summary>
        Private Function LookLike_ISO_Date() As Boolean
            If Me.Value Is Nothing Then Return False
            If Me.Value.Length = 10 Then Return True
            Return False
        End Function


        Public Function TryGetDate(ByRef item As DateTime) As Boolean
            If Not LookLike_ISO_Date() Then Return False
            Try
                item = ToDate()
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Function ToDate() As DateTime
            ' Uses the same offsets as ToDateTime for the first ten characters; separators are not
            ' checked.
            Return New DateTime(CInt(Value.Substring(0, 4)), CInt(Value.Substring(5, 2)), CInt(Value.Substring(8, 2)))
        End Function

        Public Sub FromDate(item As DateTime)
            _Value = String.Format("{0}-{1}-{2}", item.Year.ToString("0000"), item.Month.ToString("00"), item.Day.ToString("00"))
        End Sub

        Public Function CompareTo(other As StringValue) As Integer Implements IComparable(Of StringValue).CompareTo
            Return CompareToInternal(other)
        End Function

        Public Overrides Function CompareToInternal(other As CellValueBase) As Integer
            ' Throws if other is not a StringValue; String.CompareTo orders by the current
            ' culture.
            Return Me.Value.CompareTo(DirectCast(other, StringValue).Value)
        End Function

    End Class
End Namespace
