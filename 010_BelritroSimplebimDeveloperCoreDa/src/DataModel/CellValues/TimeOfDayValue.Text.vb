Imports System.Text.RegularExpressions

Namespace DataModel.CellValues
' Written for part 006 (templates give a time of day as text or as a date cell): the two
' constructors its callers use (TemplateEngine.RuleBasedRowGroups.vb, TemplateItem/CellValue).
Partial Public Class TimeOfDayValue

    ''' <summary>
    ''' The time part of a date; the date itself is dropped.
    ''' </summary>
    Public Sub New(value As DateTime)
        _value = New TimeOfDay(value.Hour, value.Minute, value.Second, If(value.Millisecond = 0, Nothing, value.Millisecond.ToString("000")), Nothing)
    End Sub

    ''' <summary>
    ''' Text in the form hh:mm[:ss[.fff]][Z|+hh:mm|-hh:mm]; any other text gives an empty time of day.
    ''' </summary>
    Public Sub New(value As String)
        Dim m = Regex.Match(If(value, String.Empty).Trim(), "^(\d{1,2}):(\d{2})(?::(\d{2})(?:\.(\d+))?)?(Z|[+-]\d{2}:\d{2})?$")
        If m.Success Then
            _value = New TimeOfDay(CInt(m.Groups(1).Value), CInt(m.Groups(2).Value),
                                   If(m.Groups(3).Success, CInt(m.Groups(3).Value), -1),
                                   If(m.Groups(4).Success, m.Groups(4).Value, Nothing),
                                   If(m.Groups(5).Success, m.Groups(5).Value, Nothing))
        Else
            _value = New TimeOfDay(True)
        End If
    End Sub

End Class
End Namespace
