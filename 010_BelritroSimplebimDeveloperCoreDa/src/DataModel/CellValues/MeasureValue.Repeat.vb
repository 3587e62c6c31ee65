' Holds one double as a unitless measure cell value, formatting it with or without a unit,
' comparing it by numeric value and writing it in binary. Both serialization methods write an
' optional field code byte 7 followed by the 8-byte double, so the two stream forms stay
' identical.
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.simplebim.Developer.Core.Units
Imports System.Globalization

Namespace DataModel.CellValues

    ''' <summary>
    ''' Represents a measure value
    ''' </summary>
    ''' <remarks>Measure values are not extended with units. The unit system is in hands of application environment.</remarks>
    Public NotInheritable Class MeasureValue
        Inherits CellValueSingle

        Public ReadOnly Property Value As Double

        Public Overrides Function ToString() As String
            ' Zero is returned as the literal "0" without culture formatting, and negative zero
            ' also compares equal to 0 here, so it prints "0" too. Other values use the current
            ' culture, so 1.5 may print as "1,5".
            If Value = 0 Then
                Return "0"
            Else
                Return Value.ToString(CultureInfo.CurrentCulture)
            End If
        End Function

        Public Overloads Function ToString(unit As UnitDefinitionBase) As String
            ' With no unit, the raw value is followed by " [-]", so 2.5 gives "2.5 [-]" under a
            ' culture that uses a dot. Otherwise formatting is handed to the application's unit
            ' utility.
            If unit Is Nothing Then Return _Value.ToString + " " + "[-]"
            Return Application.UnitUtility.MeasureValueString(_Value, unit)
        End Function

        Public Overrides ReadOnly Property Type As String
            Get
                Return "MeasureValue"
            End Get
        End Property

        Public Overrides Function GetHashCode() As Integer
            Return _Value.GetHashCode
        End Function

        ''' <summary>
        ''' Equality requires the other value to be a MeasureValue and uses plain double comparison,
        ''' so 0 and -0 match and no tolerance is applied.
        ''' </summary>
        Public Overrides Function Equals(other As CellValueBase) As Boolean
            If TypeOf other Is MeasureValue Then
                Dim otherMeasureValue As MeasureValue
                otherMeasureValue = other
                Return Value = otherMeasureValue.Value
            Else
                Return False
            End If
        End Function

        Public Overrides ReadOnly Property DataType As DataModel.Columns.ColumnType
            Get
                Return DataModel.Columns.ColumnType.MeasureValue
            End Get
        End Property

        Friend Overrides Sub AppendToStreamSection(writer As StreamSectionWriter, Optional ByVal prefixWithFieldCode As Boolean = True)
            If prefixWithFieldCode Then writer.WriteByte(7)
            writer.WriteDouble(_Value)
        End Sub

        Friend Overrides Sub AppendToStream(stream As ContiguousMemoryStream, ByVal prefixWithFieldCode As Boolean)
            If prefixWithFieldCode Then stream.WriteByte(7)
            stream.WriteDouble(_Value)
        End Sub


        Friend Overrides ReadOnly Property ValueInternal As Object
            Get
                Return Value
            End Get
        End Property
    End Class

End Namespace
