Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization
Imports System.IO
Imports System.Globalization

Namespace DataModel.CellValues

    ''' <summary>Represents an integer value.</summary>
    Partial Public NotInheritable Class IntegerValue
        Inherits CellValueSingle

        Private Const IntegerStr As String = "Integer"
        Private _value As Integer

        Public ReadOnly Property Value As Integer
            Get
                Return _value
            End Get
        End Property

        ''' <summary>Initializes new instance</summary>
        Public Sub New(ByVal value As Integer)
            _value = value
        End Sub

        ''' <summary>Creates new instance.</summary>
        Public Sub New()
            Me.New(CInt(0))
        End Sub

        Public Overrides Function ToString() As String
            ' Formatting uses the current culture, so the same value can produce different text on
            ' different machines.
            Return _value.ToString(CultureInfo.CurrentCulture)
        End Function

        Public Overrides ReadOnly Property Type As String
            Get
                Return IntegerStr
            End Get
        End Property

        Public Overrides Function GetHashCode() As Integer
            ' This is consistent with Equals because both use only _value.
            Return _value.GetHashCode()
        End Function

        Public Overrides Function Equals(ByVal other As CellValueBase) As Boolean
            ' Returns False for Nothing and for any other cell type, even a list or another value
            ' holding the same number.
            Return TypeOf (other) Is IntegerValue _
                   AndAlso _value = DirectCast(other, IntegerValue).Value
        End Function

        Public Overrides ReadOnly Property DataType As ColumnType
            Get
                Return ColumnType.Integer
            End Get
        End Property

        Friend Overrides Sub AppendToStreamSection(ByVal writer As StreamSectionWriter, Optional ByVal prefixWithFieldCode As Boolean = True)
            ' Byte 5 comes before the value only when prefixWithFieldCode is true, so a reader has
            ' to know from context whether to expect it. AppendToStream writes the same code, and
            ' the two must stay in step.
            If prefixWithFieldCode Then writer.WriteByte(5)
            writer.WriteInt32(_value)
        End Sub

        Friend Overrides Sub AppendToStream(ByVal stream As ContiguousMemoryStream, ByVal prefixWithFieldCode As Boolean)
            If prefixWithFieldCode Then stream.WriteByte(5)
            stream.WriteInt32(_value)
        End Sub

        Friend Overrides ReadOnly Property ValueInternal() As Object
            Get
                Return _value
            End Get
        End Property

    End Class

End Namespace
