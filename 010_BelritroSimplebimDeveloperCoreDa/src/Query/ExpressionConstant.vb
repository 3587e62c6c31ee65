Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Belritro.Simplebim.Developer.Core.Units

Namespace Query

''' <summary>
''' Holds one numeric constant parsed from text, with the measurement unit found in that text, if
''' any.
''' </summary>
Public Class ExpressionConstant

    Private _value As Double
    Private _unit As UnitDefinitionBase
    Private _originalValueString As String

    Public ReadOnly Property Value As Double
        Get
            Return _value
        End Get
    End Property

    Public ReadOnly Property Unit As UnitDefinitionBase
        Get
            Return _unit
        End Get
    End Property

    Public ReadOnly Property OriginalValueString As String
        Get
            Return _originalValueString
        End Get
    End Property

    Public ReadOnly Property HasUnit As Boolean
        Get
            Return Me.Unit IsNot Nothing
        End Get
    End Property

    Public Sub New(valueStr As String)
        SetValues(valueStr)
    End Sub

    'This method tries to parse value string to get measurement unit and value of constant.
    Public Sub SetValues(valueStr As String)

        ' Stored before trimming, so OriginalValueString keeps any surrounding whitespace.
        _originalValueString = valueStr
        valueStr = valueStr.Trim()

        Dim numbers As MatchCollection = Regex.Matches(valueStr, Q.s("qbGHqhBLendwtuygMzo8zeyuQpIsoDDW7JjuvA=="))
        ' Exactly one match is required; text with no match or with several matches throws
        ' ArgumentException.
        If numbers.Count <> 1 Then
            Throw New ArgumentException(String.Format(Q.s("+/epLb/IooW9zbDaeSiD4wxcDI6Vv9Oc8NIXc2oIWM4IXQszVy98FmpNCJyOd5Iq"), valueStr))
        End If

        Dim parsedValue As Double
        ' Invariant culture makes parsing independent of the machine locale, and NumberStyles.Any
        ' also accepts signs, thousands separators and exponents.
        If Double.TryParse(numbers(0).Value, NumberStyles.Any, CultureInfo.InvariantCulture, parsedValue) Then
            _value = parsedValue
        Else
            Throw New ArgumentException(String.Format(Q.s("+/epLb/IooW9zbDaeSiD4wxcDI6Vv9Oc8NIXc2oIWM4I2BiXRHq9kOBxy2H+BH05"), numbers(0).Value))
        End If

        Dim units As MatchCollection = Regex.Matches(valueStr, Q.s("qbGHqhBLendwtuygMzo8zeyuQpIsoDDW7JjuvA=="))
        If units.Count > 0 Then
            Dim unitStr As String = units(0).Value
            _unit = Application.UnitUtility.GetUnitDefinition(unitStr)
        End If

    End Sub

    ''' <summary>
    ''' Throws when this constant has no unit or the target is Nothing. Units that cannot be
    ''' converted return the value unchanged instead of failing.
    ''' </summary>
    Public Function GetConvertedValue(targetUnit As UnitDefinitionBase) As Double
        If Me.Unit Is Nothing Then
            Throw New ArgumentException(Q.s("pm0DRkF7/UVprl+50c9dPA=="))
        End If

        If targetUnit Is Nothing Then
            Throw New ArgumentException(Q.s("/H1MJA3ysHsh8A0ew4e/1g=="))
        End If

        If Application.UnitUtility.CanConvertMeasureValue(Me.Unit, targetUnit) Then
            Return Application.UnitUtility.ConvertMeasureValue(Me.Value, Me.Unit, targetUnit)
        End If

        Return Me.Value
    End Function

    ''' <summary>
    ''' Finds all constants in the given expression and converts them to the given result unit if possible.
    ''' Returns result expression string in which converted constants are inserted.
    ''' </summary>
    Public Overloads Shared Function ConvertConstants(expression As String, resultUnit As UnitDefinitionBase) As String

        ' Indices refer to the unmodified expression, which is what Regex.Replace reports in
        ' Match.Index.
        Dim quotedIntervals As List(Of Tuple(Of Integer, Integer)) = findQuotedIntervals(expression)

        Dim regexStr As String = Q.s("NCutbL30NjV9XrVf6tEF8/4WB7CP+w9OHEe+MiRNRxI=")

        'Callback function for Match Evaluator which checks if current match is presented in quoted interval or not and converts it if it is not quoted, then returns value of current match.
        Dim getMatchValue As Func(Of Match, String) = Function(m As Match)
                                                          'Check if match is quoted or not.
                                                          If quotedIntervals.Any(Function(quoted As Tuple(Of Integer, Integer)) quoted.Item1 <= m.Index AndAlso quoted.Item2 >= m.Index) Then
                                                              'Current match is found within quoted interval so return original value without any changes.
                                                              Return m.Value
                                                          Else
                                                              'Current match is not found within quoted intervals so get constant and convert it into the result unit.
                                                              Dim constant As New ExpressionConstant(m.Groups(0).Value)
                                                              Dim newValue As Double
                                                              ' Without a unit or a result unit, the value is not
                                                              ' converted but is still reformatted. For example,
                                                              ' "1.50" becomes "1.5".
                                                              If constant.HasUnit AndAlso resultUnit IsNot Nothing Then
                                                                  newValue = constant.GetConvertedValue(resultUnit)
                                                              Else
                                                                  newValue = constant.Value
                                                              End If

                                                              ' The whole match is replaced by group 1 followed by
                                                              ' the number, so any other text the match covered is
                                                              ' dropped.
                                                              Return m.Groups(1).Value & newValue.ToString(CultureInfo.InvariantCulture)
                                                          End If
                                                      End Function

        Return Regex.Replace(expression, regexStr, New MatchEvaluator(AddressOf getMatchValue.Invoke))

    End Function

    ''' <summary>
    ''' Finds intervals which are quoted in essays like 'quoted text'.
    ''' </summary>
    ''' <param name="expression">Original essay</param>
    ''' <returns>List of quoted intervals</returns>
    Private Shared Function findQuotedIntervals(expression As String) As List(Of Tuple(Of Integer, Integer))

        Dim result As List(Of Tuple(Of Integer, Integer)) = New List(Of Tuple(Of Integer, Integer))
        'Boolean flag that is true after quote mark until the next quote mark.
        Dim isInsideQuote As Boolean = False
        'Index of currently parsed quote mark.
        Dim quoteStartIndex As Integer = 0

        ' Every quote character toggles the state, with no escaping. An unclosed final quote adds
        ' no interval, so text after it is still converted.
        For i As Integer = 0 To expression.Length - 1
            If expression(i) = Q.s("UShKskGbJG/0EJrt8JYQwA==") Then
                If isInsideQuote Then
                    ' The interval includes both quote positions. A match counts as quoted only by
                    ' its start index.
                    result.Add(New Tuple(Of Integer, Integer)(quoteStartIndex, i))
                Else
                    quoteStartIndex = i
                End If
                isInsideQuote = Not isInsideQuote
            End If
        Next

        Return result
    End Function

End Class

End Namespace
