' Stand-in for the control vendor's calc manager and calc engine (Infragistics.Win.UltraWinCalcManager,
' Infragistics.Win.CalcEngine): named references are put into the formula as literals and the
' formula is evaluated by NPOI's Excel formula engine in a scratch cell.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports NPOI.SS.UserModel

Namespace Infragistics.Win.CalcEngine
    Public Class UltraCalcErrorValue
        Public Sub New(message As String)
            Me.Message = message
        End Sub
        Public ReadOnly Property Message As String
        Public Overrides Function ToString() As String
            Return Message
        End Function
    End Class

    Public Class UltraCalcValue
        Public Sub New(value As Object)
            Me.Value = value
        End Sub
        Public ReadOnly Property Value As Object
        Public Function GetResolvedValue() As Object
            Return Value
        End Function
        Public Function IsError() As Boolean
            Return TypeOf Value Is UltraCalcErrorValue
        End Function
        Public Function IsNull() As Boolean
            Return Value Is Nothing
        End Function
        Public Function IsBoolean() As Boolean
            Return TypeOf Value Is Boolean
        End Function
        Public Function IsDateTime() As Boolean
            Return TypeOf Value Is Date
        End Function
        Public Function IsString() As Boolean
            Return TypeOf Value Is String
        End Function
        Public Function ToBoolean() As Boolean
            Return Convert.ToBoolean(Value, CultureInfo.InvariantCulture)
        End Function
        Public Function ToDateTime() As Date
            Return Convert.ToDateTime(Value, CultureInfo.InvariantCulture)
        End Function
        Public Overrides Function ToString() As String
            Return Convert.ToString(Value, CultureInfo.InvariantCulture)
        End Function
    End Class
End Namespace

Namespace Infragistics.Win.UltraWinCalcManager
    Public Class NamedReference
        Public Sub New(key As String, formula As String)
            Me.Key = key
            Me.Formula = formula
        End Sub
        Public ReadOnly Property Key As String
        Public Property Formula As String
    End Class

    Public Class NamedReferencesCollection
        Inherits System.Collections.ObjectModel.KeyedCollection(Of String, NamedReference)
        Public Sub New()
            MyBase.New(StringComparer.OrdinalIgnoreCase)
        End Sub
        Protected Overrides Function GetKeyForItem(item As NamedReference) As String
            Return item.Key
        End Function
        Public Overloads Function Add(key As String, formula As String) As NamedReference
            Dim r As New NamedReference(key, formula)
            Add(r)
            Return r
        End Function
    End Class

    Public Class UltraCalcManager
        Inherits Component
        Public ReadOnly Property NamedReferences As New NamedReferencesCollection
        Private ReadOnly _cell As ICell = New NPOI.XSSF.UserModel.XSSFWorkbook().CreateSheet().CreateRow(0).CreateCell(0)

        ''' <summary>References are read when a formula is calculated, so there is nothing to wait for.</summary>
        Public Sub ReCalc(millisecondsTimeout As Integer)
        End Sub

        ''' <summary>Evaluates <paramref name="formula"/>; a syntax error throws, an unknown reference or a
        ''' failed calculation gives an error value.</summary>
        Public Function Calculate(formula As String) As CalcEngine.UltraCalcValue
            Dim missing As String = Nothing
            Dim text = Regex.Replace(formula, "\[([^\]]+)\]", Function(m)
                                                                   If Not NamedReferences.Contains(m.Groups(1).Value) Then missing = m.Groups(1).Value : Return "0"
                                                                   ' The reference's Formula text goes in as a constant
                                                                   ' value and is never calculated itself, unlike
                                                                   ' UltraCalcManager, where a named reference's
                                                                   ' formula is calculated. A reference whose formula
                                                                   ' is 1+2 therefore enters as the text "1+2", not as
                                                                   ' 3.
                                                                   Return Literal(NamedReferences(m.Groups(1).Value).Formula)
                                                               End Function)
            If missing IsNot Nothing Then Return New CalcEngine.UltraCalcValue(New CalcEngine.UltraCalcErrorValue("#REF! " & missing))
            _cell.SetCellFormula(text)
            Dim v = _cell.Sheet.Workbook.GetCreationHelper().CreateFormulaEvaluator().Evaluate(_cell)
            If v Is Nothing Then Return New CalcEngine.UltraCalcValue(Nothing)
            Select Case v.CellType
                Case CellType.Blank : Return New CalcEngine.UltraCalcValue(Nothing)
                Case CellType.Boolean : Return New CalcEngine.UltraCalcValue(v.BooleanValue)
                Case CellType.Numeric : Return New CalcEngine.UltraCalcValue(v.NumberValue)
                Case CellType.Error : Return New CalcEngine.UltraCalcValue(New CalcEngine.UltraCalcErrorValue(FormulaError.ForInt(v.ErrorValue).String))
                Case Else : Return New CalcEngine.UltraCalcValue(v.StringValue)
            End Select
        End Function

        Private Shared Function Literal(value As String) As String
            Dim d As Double
            If value Is Nothing Then Return """"""
            If Double.TryParse(value, NumberStyles.Float, CultureInfo.InvariantCulture, d) Then Return "(" & d.ToString("R", CultureInfo.InvariantCulture) & ")"
            If value.Equals("TRUE", StringComparison.OrdinalIgnoreCase) OrElse value.Equals("FALSE", StringComparison.OrdinalIgnoreCase) Then Return value.ToUpperInvariant()
            If value.Length > 1 AndAlso value.StartsWith("""") AndAlso value.EndsWith("""") Then Return value
            Return """" & value.Replace("""", """""") & """"
        End Function
    End Class
End Namespace
