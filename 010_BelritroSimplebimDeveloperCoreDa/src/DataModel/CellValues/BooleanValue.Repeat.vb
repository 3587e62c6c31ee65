' Wraps one Boolean as a single-valued cell value. Text output and equality work on the flag
' alone, and equality matches only other BooleanValue instances. Serialization writes an optional
' leading byte 1 and then the flag, either to a section writer or to a contiguous memory stream.
Imports System.Globalization
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization

Namespace DataModel.CellValues
    Public NotInheritable Class BooleanValue
        Inherits CellValueSingle
#Region "Constants"
        Private Const _Name As String = "Boolean"
#End Region

#Region "Private members"
        Private _value As Boolean
#End Region

#Region "Properties"
        Public ReadOnly Property Value As Boolean
            Get
                Return _value
            End Get
        End Property
#End Region

#Region "Overrides"
        Public Overrides Function ToString() As String
            ' Boolean ignores the format provider, so the text is always "True" or "False"
            ' whatever the current culture.
            Return _value.ToString(CultureInfo.CurrentCulture)
        End Function

        Public Overrides ReadOnly Property Type As String
            Get
                Return BelritroResources.Element_Type_Boolean
            End Get
        End Property

        Public Overrides Function GetHashCode() As Integer
            Return _value.GetHashCode()
        End Function

        ''' <summary>
        ''' Returns False for Nothing or any other value kind, because the TypeOf test fails before
        ''' the cast.
        ''' </summary>
        Public Overrides Overloads Function Equals(ByVal other As CellValueBase) As Boolean
            Return TypeOf other Is BooleanValue AndAlso (_value = DirectCast(other, BooleanValue)._value)
        End Function

        Public Overrides ReadOnly Property DataType As Columns.ColumnType
            Get
                Return Columns.ColumnType.Boolean
            End Get
        End Property

        Friend Overrides Sub AppendToStreamSection(writer As StreamSectionWriter, Optional prefixWithFieldCode As Boolean = True)
            If prefixWithFieldCode = True Then
                writer.WriteByte(1)
            End If

            writer.WriteBool(_value)
        End Sub

        Friend Overrides Sub AppendToStream(stream As Serialization.ContiguousMemoryStream, prefixWithFieldCode As Boolean)
            If prefixWithFieldCode = True Then
                stream.WriteByte(1)
            End If

            ' For a Boolean, BitConverter.GetBytes returns one byte, 1 for True and 0 for False,
            ' so index 0 is the whole value.
            stream.WriteByte(BitConverter.GetBytes(_value)(0))
        End Sub

        ''' <summary>
        ''' The return type is Object, so the Boolean is boxed on every read.
        ''' </summary>
        Friend Overrides ReadOnly Property ValueInternal As Object
            Get
                Return Me._value
            End Get
        End Property

#End Region
    End Class
End Namespace
