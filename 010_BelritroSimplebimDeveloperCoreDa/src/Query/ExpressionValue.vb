' Pairs a name with a value already turned into invariant-culture text, so each constructor fixes
' both fields once and the read-only properties only return them. Cell values go through one of
' two shared converters, chosen by constructor: the plain one writes numbers as they are, while
' the unit-aware one passes doubles and measure values through GetMeasureValue to convert and
' round them, then formats them with the unit's format string. Booleans become the literal TRUE or
' FALSE on both paths.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.Units

Namespace Query
Public Structure ExpressionValue
    Private ReadOnly _name As String
    Private ReadOnly _value As String

    Public Sub New(name As String, value As String)
        _name = name
        _value = value
    End Sub

    Public Sub New(name As String, value As Double)
        _name = name
        _value = Application.EncodeDoubleAsStringInvariantCulture(value)
    End Sub

    Public Sub New(name As String, value As Integer)
        _name = name
        ' Invariant culture keeps the text the same whatever the current thread's culture is.
        _value = value.ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Sub

    Public Sub New(name As String, value As Date)
        _name = name
        ' Invariant culture gives the date one fixed layout, whatever the machine's regional
        ' settings.
        _value = value.ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Sub

    Public Sub New(name As String, value As CellValueBase)
        _name = name
        _value = GetStringValueOfCellValue(value)
    End Sub

    ''' <summary>
    ''' When targetUnit is Nothing, the cell's own unit is used, so the value is rounded but not
    ''' converted.
    ''' </summary>
    Public Sub New(name As String, value As CellValueBase, cellValueUnit As UnitDefinitionBase, targetUnit As UnitDefinitionBase)
        _name = name
        _value = GetStringValueOfCellValue(value, cellValueUnit, targetUnit)
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return _name
        End Get
    End Property

    Public ReadOnly Property Value As String
        Get
            Return _value
        End Get
    End Property

    Private Shared Function GetStringValueOfCellValue(cellValue As CellValueBase, cellValueUnit As UnitDefinitionBase, targetUnit As UnitDefinitionBase) As String
        Dim valueAsString As String

        Dim columnType As ColumnType = cellValue.DataType
        Select Case columnType
            Case ColumnType.Integer, ColumnType.Logical
                valueAsString = cellValue.ToString()
            Case ColumnType.Boolean
                ' A cell reporting the Boolean data type is cast to BooleanValue; any other
                ' runtime type would throw an invalid cast exception here.
                If CType(cellValue, BooleanValue).Value Then
                    valueAsString = "TRUE"
                Else
                    valueAsString = "FALSE"
                End If
            Case ColumnType.String
                valueAsString = String.Format("{0}", cellValue.ToString())
            Case ColumnType.Double, ColumnType.MeasureValue
                Dim measureValue As Double = GetMeasureValue(cellValue, targetUnit, cellValueUnit)
                ' By now targetUnit has been replaced with cellValueUnit if it was Nothing,
                ' because GetMeasureValue takes it ByRef, so the format string matches the
                ' rounding unit.
                valueAsString = measureValue.ToString(Application.UnitUtility.MeasureValueFormatString(targetUnit, False), System.Globalization.CultureInfo.InvariantCulture)
            Case Else
                valueAsString = cellValue.ToString()
        End Select

        Return valueAsString
    End Function

    Private Shared Function GetStringValueOfCellValue(cellValue As CellValueBase) As String
        Dim valueAsString As String

        Dim columnType As ColumnType = cellValue.DataType
        Select Case columnType
            Case ColumnType.Integer, ColumnType.Logical
                valueAsString = cellValue.ToString()
            Case ColumnType.Boolean
                If CType(cellValue, BooleanValue).Value Then
                    valueAsString = "TRUE"
                Else
                    valueAsString = "FALSE"
                End If
            Case ColumnType.String
                valueAsString = String.Format("{0}", cellValue.ToString())
            Case ColumnType.Double, ColumnType.MeasureValue
                ' This path does no unit conversion or rounding; the full double is written with
                ' invariant culture.
                Dim measureValue As Double = cellValue.ToDouble().Value
                valueAsString = measureValue.ToString(System.Globalization.CultureInfo.InvariantCulture)
            Case Else
                valueAsString = cellValue.ToString()
        End Select

        Return valueAsString
    End Function

    ''' <summary>
    ''' targetUnit is ByRef so that the caller sees the unit that was actually used when it chooses
    ''' the format string.
    ''' </summary>
    Private Shared Function GetMeasureValue(cellValue As CellValueBase, ByRef targetUnit As UnitDefinitionBase, cellValueUnit As UnitDefinitionBase) As Double
        Dim measureValue As Double = cellValue.ToDouble().Value

        If targetUnit Is Nothing Then
            targetUnit = cellValueUnit
        End If

        ' IsNot compares references, so conversion is skipped only when both arguments are the
        ' same unit instance.
        If cellValueUnit IsNot targetUnit Then
            measureValue = Application.UnitUtility.ConvertMeasureValue(measureValue, cellValueUnit, targetUnit)
        End If

        ' Rounding follows the resolved target unit.
        Return Application.UnitUtility.GetRoundedValue(measureValue, targetUnit)
    End Function

End Structure
End Namespace
