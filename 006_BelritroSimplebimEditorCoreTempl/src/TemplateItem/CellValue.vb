' Holds one template cell's raw value in up to five nullable slots (string, boolean, integer,
' double and date) and turns it into the typed cell value that a column expects. GetCellValue
' picks a conversion by column type. Most conversions return Nothing when the slot they need is
' empty or the value they build is not valid, so a Nothing result means no cell. The date-time and
' time-of-day conversions read the date slot first and fall back to parsing the string. Measure
' values go through the engine's unit conversion, using the given unit and template units, before
' they are wrapped.
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Extensions
Imports Belritro.Simplebim.Developer.Core.Units

Namespace TemplateItem
''' <summary>
''' The slots are independent: setting one never clears another, so several can hold values at once,
''' and each conversion reads only the slots it needs.
''' </summary>
Public Class CellValue
#Region "Constructors"

    Public Sub New(ByVal valueString As String, ByVal valueBoolean As Boolean?, ByVal valueInteger As Integer?, ByVal valueDouble As Double?, ByVal valueDate As Date?)
        _valueString = valueString
        _valueBoolean = valueBoolean
        _valueInteger = valueInteger
        _valueDouble = valueDouble
        _valueDate = valueDate
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Returns Nothing for any column type not listed in the Select. The Double and MeasureValue
    ''' cases read only the double slot, so a cell holding just ValueInteger = 5 gives Nothing for a
    ''' Double column.
    ''' </summary>
    Public Function GetCellValue(ByVal dataType As ColumnType,
                                 ByVal unit As UnitDefinitionBase,
                                 ByVal templateUnits As Dictionary(Of UnitType, UnitDefinitionBase),
                                 ByVal engine As TemplateEngine) As CellValueBase
        Dim result As CellValueBase
        Select Case dataType
            Case ColumnType.Boolean
                result = ValueAsBooleanValue
            Case ColumnType.Date
                result = ValueAsDateValue
            Case ColumnType.DateTime
                result = ValueAsDateTimeValue
            Case ColumnType.[Double]
                ' The integer slot is not used as a fallback here. Only a stored double produces a
                ' DoubleValue.
                If Not _valueDouble.HasValue Then
                    result = Nothing
                Else
                    result = New DoubleValue(_valueDouble.Value)
                End If
            Case ColumnType.Integer
                result = ValueAsIntegerValue
            Case ColumnType.Logical
                ' Unlike the other types, a missing boolean does not give Nothing. It becomes an
                ' explicit Unknown logical value, so Logical columns always receive a cell.
                Dim boolValue = ValueAsBooleanValue

                If boolValue Is Nothing Then
                    result = New LogicalValue(DataCube.LogicalType.Unknown)
                ElseIf boolValue.Value Then
                    result = New LogicalValue(DataCube.LogicalType.[True])
                Else
                    result = New LogicalValue(DataCube.LogicalType.[False])
                End If
            Case ColumnType.MeasureValue
                If Not _valueDouble.HasValue Then
                    result = Nothing
                Else
                    ' The unit, the template units and the engine are only used in this case. When
                    ' the engine returns an empty Nullable, the cell is left out, the same as when
                    ' the double is missing.
                    Dim measureValue = engine.GetUnitConvertedValue(_valueDouble.Value, ColumnType.MeasureValue, unit, templateUnits)

                    If measureValue.HasValue Then
                        result = New MeasureValue(measureValue.Value)
                    Else
                        result = Nothing
                    End If
                End If
            Case ColumnType.String
                result = ValueAsStringValue
            Case ColumnType.TimeOfDay
                result = ValueAsTimeOfDayValue
            Case Else
                result = Nothing
        End Select

        Return result
    End Function

#End Region

#Region "Properties"

    Public Property ValueString() As String
        Get
            Return _valueString
        End Get
        Set(ByVal value As String)
            _valueString = value
        End Set
    End Property
    
    ''' <summary>
    ''' Empty and whitespace-only strings count as no value here. For example, "  " gives Nothing.
    ''' </summary>
    Public ReadOnly Property ValueAsStringValue() As StringValue
        Get
            If String.IsNullOrWhiteSpace(_valueString) Then
                Return Nothing
            Else
                Return New StringValue(_valueString)
            End If
        End Get
    End Property

    ''' <summary>
    ''' True for empty and whitespace-only strings too, so for "  " this is True while
    ''' ValueAsStringValue returns Nothing.
    ''' </summary>
    Public ReadOnly Property HasValueString() As Boolean
        Get
            Return _valueString IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Goes through ValueAsDateTimeValue, so a parseable string with no date slot still yields a
    ''' Date.
    ''' </summary>
    Public ReadOnly Property ValueAsDate() As Date?
        Get
            Dim dateTimeValue = Me.ValueAsDateTimeValue

            If dateTimeValue Is Nothing OrElse Not dateTimeValue.IsValid Then
                Return Nothing
            Else
                Return dateTimeValue.Value
            End If
        End Get
    End Property

    ''' <summary>
    ''' Uses only the date slot and never parses the string. A date written only as a string gives
    ''' Nothing for a Date column but can give a value for a DateTime column.
    ''' </summary>
    Public ReadOnly Property ValueAsDateValue() As DateValue
        Get
            If Not HasValueDate Then
                Return Nothing
            End If

            Dim dateValue = New DateValue(ValueDate.Value)

            If Not dateValue.IsValid Then
                Return Nothing
            Else
                Return dateValue
            End If
        End Get
    End Property

    Public ReadOnly Property ValueAsDateTimeValue() As DateTimeValue
        Get

            Dim dateTimeValue As DateTimeValue = Nothing

            ' The date slot wins when both it and the string are set, and the string is then
            ' ignored. The string test is IsNullOrEmpty, so whitespace is passed to the parser,
            ' and any result that is not IsValid becomes Nothing below.
            If ValueDate.HasValue Then
                dateTimeValue = New DateTimeValue(ValueDate.Value)
            ElseIf Not String.IsNullOrEmpty(_valueString) Then
                dateTimeValue = New DateTimeValue(_valueString)
            End If

            If dateTimeValue Is Nothing OrElse Not dateTimeValue.IsValid Then
                Return Nothing
            Else
                Return dateTimeValue
            End If
        End Get
    End Property
    
    ''' <summary>
    ''' Follows the same order as ValueAsDateTimeValue: the date slot first, then the string, and
    ''' Nothing unless the built value is valid.
    ''' </summary>
    Public ReadOnly Property ValueAsTimeOfDayValue() As TimeOfDayValue
        Get
            Dim timeOfDayValue As TimeOfDayValue = Nothing

            If ValueDate.HasValue Then
                timeOfDayValue = New TimeOfDayValue(ValueDate.Value)
            ElseIf Not String.IsNullOrEmpty(_valueString) Then
                timeOfDayValue = New TimeOfDayValue(_valueString)
            End If

            If Not timeOfDayValue Is Nothing AndAlso timeOfDayValue.IsValid Then
                Return timeOfDayValue
            Else
                Return Nothing
            End If
        End Get
    End Property
    
    Public Property ValueBoolean() As Boolean?
        Get
            Return _valueBoolean
        End Get
        Set(ByVal value As Boolean?)
            _valueBoolean = value
        End Set
    End Property
    
    ''' <summary>
    ''' A new BooleanValue is created on every read. The Logical case in GetCellValue relies on this
    ''' returning Nothing to produce Unknown.
    ''' </summary>
    Public ReadOnly Property ValueAsBooleanValue() As BooleanValue
        Get
            If HasValueBoolean Then
                Return New BooleanValue(ValueBoolean.Value)
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property HasValueBoolean() As Boolean
        Get
            Return ValueBoolean.HasValue
        End Get
    End Property
    
    Public Property ValueInteger() As Integer?
        Get
            Return _valueInteger
        End Get
        Set(ByVal value As Integer?)
            _valueInteger = value
        End Set
    End Property
    
    Public ReadOnly Property ValueAsIntegerValue() As IntegerValue
        Get
            If HasValueInteger Then
                Return New IntegerValue(ValueInteger.Value)
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property HasValueInteger() As Boolean
        Get
            Return _valueInteger.HasValue
        End Get
    End Property
    
    Public Property ValueDouble() As Double?
        Get
            Return _valueDouble
        End Get
        Set(ByVal value As Double?)
            _valueDouble = value
        End Set
    End Property
    
    Public ReadOnly Property HasValueDouble() As Boolean
        Get
            Return _valueDouble.HasValue
        End Get
    End Property

    Public Property ValueDate() As Date?
        Get
            Return _valueDate
        End Get
        Set(ByVal value As Date?)
            _valueDate = value
        End Set
    End Property

    Public ReadOnly Property HasValueDate() As Boolean
        Get
            Return _valueDate.HasValue
        End Get
    End Property
    
    ''' <summary>
    ''' Derived, not stored: it comes from the date slot or the string through
    ''' ValueAsTimeOfDayValue, so it can have a value even when ValueDate is Nothing.
    ''' </summary>
    Public ReadOnly Property ValueTimeOfDay() As TimeOfDay?
        Get
            Dim valueTimeOfDayValue As TimeOfDayValue = Me.ValueAsTimeOfDayValue

            If valueTimeOfDayValue Is Nothing Then
                Return Nothing
            Else
                Return valueTimeOfDayValue.Value
            End If
        End Get
    End Property
    
    ''' <summary>
    ''' Each call rebuilds, and may reparse, the time-of-day value, because nothing is cached.
    ''' </summary>
    Public ReadOnly Property HasValueTimeOfDay() As Boolean
        Get
            Return ValueTimeOfDay.HasValue
        End Get
    End Property

#End Region
    
#Region "Variables"
    
    ''' <summary>
    ''' The fields are set only by the constructor and the setters, with no checks, so any mix of
    ''' filled and empty slots is possible.
    ''' </summary>
    Private _valueString As String
    Private _valueBoolean As Boolean?
    Private _valueInteger As Integer?
    Private _valueDouble As Double?
    Private _valueDate As Date?

#End Region

End Class
End Namespace
