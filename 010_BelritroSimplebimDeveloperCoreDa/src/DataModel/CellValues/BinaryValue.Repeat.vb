' Wraps binary data held in a ContiguousByteArray as a single-valued cell value whose Count is
' always 1. Equality and hashing both delegate to the wrapped array. Text output shows only the
' Type label, never the bytes. The two serialization methods write the same optional leading byte
' 19 and then let the array append its own content.
Imports Belritro.simplebim.Developer.Core.DataCube.Collections
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization

Namespace DataModel.CellValues
    ''' <summary>
    ''' Stores binary data using <see cref="ContiguousByteArray"/> (list of small byte[] instances).
    ''' </summary>
    Public NotInheritable Class BinaryValue
        Inherits CellValueSingle

#Region "Properties"
        ''' <summary>
        ''' Returns the underlying ContiguousByteArray object.
        ''' </summary>
        Public ReadOnly Property Value As ContiguousByteArray

#End Region

#Region "Overrides"
        Public Overrides Function ToString() As String
            ' we do not write any values as text
            Return Me.Type
        End Function

        Public Overrides ReadOnly Property Type As String
            Get
                Return BelritroResources.Element_Type_Binary
            End Get
        End Property

        ''' <summary>
        ''' The hash comes from the wrapped array, the same object that Equals compares, so equal
        ''' values hash alike.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Return _value.GetHashCode()
        End Function

        ''' <summary>
        ''' Returns False for Nothing or any other CellValueBase kind, because the TypeOf test fails
        ''' before the cast is reached.
        ''' </summary>
        Public Overrides Overloads Function Equals(ByVal other As CellValueBase) As Boolean
            Return TypeOf other Is BinaryValue AndAlso (_value.Equals(DirectCast(other, BinaryValue)._value))
        End Function

        Public Overrides ReadOnly Property DataType As Columns.ColumnType
            Get
                Return Columns.ColumnType.Binary
            End Get
        End Property

        Public Overrides ReadOnly Property Count As Integer
            Get
                Return 1 ' single value
            End Get
        End Property

        ''' <summary>
        ''' The leading byte is written only when prefixWithFieldCode is True, which is the default
        ''' here; the array then writes its own bytes to the section writer.
        ''' </summary>
        Friend Overrides Sub AppendToStreamSection(writer As StreamSectionWriter, Optional prefixWithFieldCode As Boolean = True)
            If prefixWithFieldCode = True Then
                writer.WriteByte(19)
            End If
            _value.Append(writer)
        End Sub


        ''' <summary>
        ''' Mirrors AppendToStreamSection with the same leading byte, but the flag has no default
        ''' here.
        ''' </summary>
        Friend Overrides Sub AppendToStream(stream As Serialization.ContiguousMemoryStream, prefixWithFieldCode As Boolean)
            If prefixWithFieldCode = True Then
                stream.WriteByte(19)
            End If

            _value.Append(stream)
        End Sub

        Friend Overrides ReadOnly Property ValueInternal As Object
            Get
                Return Me._value
            End Get
        End Property

#End Region
    End Class
End Namespace
