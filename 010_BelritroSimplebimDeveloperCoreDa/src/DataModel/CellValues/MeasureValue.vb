' Wraps a single Double as a measure-typed cell value for the data cube. It turns the value into
' display text, with an optional unit, and supports equality, hashing and ordering. It also writes
' the value to the two binary stream formats. All of these work on the same read-only Double,
' which is set once in the constructor.
#Region "Imports"
Imports Belritro.Simplebim.Core.Application

Imports Belritro.Simplebim.Developer
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.Simplebim.Developer.Core.Units

#End Region

Namespace DataModel.CellValues

    Public NotInheritable Class MeasureValue
        Inherits CellValueSingle
        Implements IComparable(Of MeasureValue)


        Public ReadOnly Property Value As Double

        Public Sub New(value As Double)
            _Value = value
        End Sub

#Region "Public"

        Public Overrides Function ToString() As String
            If Value = 0 Then
                Return My.Resources.emptyMeasureValue
            End If

            Return _Value.ToString(Global.System.Globalization.CultureInfo.CurrentCulture)
        End Function

        Public Overrides Function ToDouble() As Double?
            Return _Value
        End Function

        Public Overloads Function ToString(unit As UnitDefinitionBase) As String

            If Value = 0 Then
                Return My.Resources.emptyMeasureValue
            End If

            If unit Is Nothing Then
                ' With no unit, the number is formatted by Double.ToString with the current
                ' culture, and no unit suffix is added.
                Return _Value.ToString() & ""
            Else
                Return Application.UnitUtility.MeasureValueString(_Value, unit)
            End If
        End Function
#End Region


        Public Overrides ReadOnly Property Type As String
            Get
                Return My.Resources.MeasureName
            End Get
        End Property
        ''' <summary>
        ''' Hashing the Double matches Equals, which compares only that Double, so equal measures
        ''' hash alike.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Return _Value.GetHashCode()
        End Function

#Region "Equal"

        Public Overrides Function Equals(other As CellValueBase) As Boolean

            If TypeOf other Is MeasureValue Then
                Return Value = CType(other, MeasureValue).Value
            Else
                Return False
            End If
        End Function

        Public Overrides ReadOnly Property DataType As ColumnType
            Get
                Return ColumnType.MeasureValue
            End Get
        End Property

        Friend Overrides Sub AppendToStreamSection(writer As StreamSectionWriter, Optional prefixWithFieldCode As Boolean = True)

            ' The type byte is skipped when the caller already knows the field type, so a reader
            ' must then expect a bare Double with no leading code.
            If prefixWithFieldCode Then
                writer.WriteByte(StreamFieldTypeCode.Measure)
            End If

            writer.WriteDouble(_Value)
        End Sub

        Friend Overrides Sub AppendToStream(stream As ContiguousMemoryStream, prefixWithFieldCode As Boolean)

            ' This follows the same prefix rule as AppendToStreamSection, so both formats lay out
            ' a measure the same way.
            If (prefixWithFieldCode) Then
                stream.WriteByte(StreamFieldTypeCode.Measure)
            End If
            stream.WriteDouble(_Value)
        End Sub

        Friend Overrides ReadOnly Property ValueInternal As Object
            Get
                Return _Value
            End Get
        End Property
#End Region

#Region "Implements IComparable(Of MeasureValue)"
        Public Overloads Function CompareTo(other As MeasureValue) As Integer Implements IComparable(Of MeasureValue).CompareTo
            Return CompareToInternal(other)
        End Function

        Public Overrides Function CompareToInternal(other As CellValueBase) As Integer
            ' The caller must pass a MeasureValue. Any other cell type makes CType throw instead
            ' of comparing across types.
            Return _Value.CompareTo(CType(other, MeasureValue)._Value)
        End Function
#End Region

    End Class

End Namespace
