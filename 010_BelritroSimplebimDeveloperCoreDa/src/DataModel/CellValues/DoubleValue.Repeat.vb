' Cell holding one Double. Equality and hashing use only the number. Binary output is field code
' 3, when requested, followed by the double. The same layout goes to both kinds of writer.
Imports System.Globalization
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns

Namespace DataModel.CellValues
    Public NotInheritable Class DoubleValue
        Inherits CellValueSingle

        ''' <summary>
        ''' The compiler-generated backing field _Value is read directly by every member below.
        ''' </summary>
        Public ReadOnly Property Value As Double

        Public Overrides Function ToString() As String
            ' Uses the current culture, so 1.5 renders as "1,5" under a culture with a comma
            ' decimal separator.
            Return _Value.ToString(CultureInfo.CurrentCulture)
        End Function

        Public Overrides ReadOnly Property Type As String
            Get
                Return "DoubleValue"
            End Get
        End Property

        ''' <summary>
        ''' Equal numbers give equal hashes, matching Equals below.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Return _Value.GetHashCode()
        End Function

        Public Overloads Overrides Function Equals(other As CellValueBase) As Boolean
            If TypeOf other Is DoubleValue Then
                ' Compares by numeric value; any other cell type, including a DoubleValueList with
                ' one item, is unequal.
                Return _Value = DirectCast(other, DoubleValue)._Value
            Else
                Return False
            End If
        End Function

        Public Overrides ReadOnly Property DataType As ColumnType
            Get
                Return ColumnType.Double
            End Get
        End Property

        ''' <summary>
        ''' Appends the cell value to the stream section
        ''' </summary>
        ''' <param name="writer"></param>
        ''' <param name="prefixWithFieldCode"></param>
        ''' <remarks></remarks>
        Friend Overrides Sub AppendToStreamSection(ByVal writer As StreamSectionWriter,
                                          Optional ByVal prefixWithFieldCode As Boolean = True)
            If prefixWithFieldCode Then
                ' Code 3 marks a single double; the list type uses 4.
                writer.WriteByte(3)
            End If
            writer.WriteDouble(_Value)
        End Sub

        ''' <summary>
        ''' Appends the cell value to the memory stream
        ''' </summary>
        ''' <param name="stream"></param>
        ''' <param name="prefixWithFieldCode"></param>
        ''' <remarks></remarks>
        Friend Overrides Sub AppendToStream(ByVal stream As ContiguousMemoryStream, ByVal prefixWithFieldCode As Boolean)
            If prefixWithFieldCode Then
                stream.WriteByte(3)
            End If
            stream.WriteDouble(_Value)
        End Sub

        Friend Overrides ReadOnly Property ValueInternal As Object
            Get
                ' Returned as a boxed Double.
                Return _Value
            End Get
        End Property
    End Class
End Namespace
