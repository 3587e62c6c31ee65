' Describes one validation rule for the text values in a single table column: the table and
' column, a string operator, case sensitivity, whether empty values are allowed, a separator and
' the list of values to compare with. The first constructor keeps the raw template text and also
' resolves it into typed settings with defaults. The second constructor takes settings that are
' already typed, so the raw text properties stay unset for objects built that way. IsValid reports
' whether the rule has enough information to run.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Editor.Core.Common

Namespace TemplateItem
Public Class RulesForStringCellValues
    Inherits ValidationItemBase

    Private _tableKeyOrName As String
    Private _columnKeyOrName As String
    Private _stringOperator As String
    Private _caseSensitive As String
    Private _allowEmptyValues As String
    Private _separator As String
    Private _mustHaveUniqueValues As Boolean

    Private _stringOperatorResolved As Query.StringOperator
    Private _caseSensitiveResolved As Boolean
    Private _allowEmptyValuesResolved As Boolean

    Private _values As List(Of String)
    Private _target As ValidationTarget


    Sub New(tableKeyOrName As String,
            columnKeyOrName As String,
            stringOperator As String,
            caseSensitive As String,
            allowEmptyValues As String,
            separator As String,
            values As List(Of String))
        MyBase.New()
        ' The table field is not assigned directly here; it is passed to GetTarget along with the
        ' raw table text, and the result becomes the validation target.
        _target = GetTarget(tableKeyOrName, _tableKeyOrName)
        _columnKeyOrName = columnKeyOrName
        _stringOperator = stringOperator

        _caseSensitive = caseSensitive
        _allowEmptyValues = allowEmptyValues
        _separator = separator
        _values = values

        Dim so = ResolveStringOperator(stringOperator)
        ' A zero result means the text did not resolve to an operator, and the rule falls back to
        ' EqualTo.
        If so = 0 Then
            _stringOperatorResolved = Query.StringOperator.EqualTo
        Else
            _stringOperatorResolved = so
        End If

        ' The unique-values mode is detected from the raw operator text, separately from operator
        ' resolution, and ignores case, so "Must Have Unique Values" turns it on.
        _mustHaveUniqueValues = String.Equals(_stringOperator, "must have unique values", StringComparison.OrdinalIgnoreCase)

        Dim cs = ResolveBoolean(caseSensitive)
        If Not cs.HasValue Then
            ' Unset or unrecognised case-sensitivity text defaults to case-sensitive comparison.
            _caseSensitiveResolved = True
        Else
            _caseSensitiveResolved = cs.Value
        End If

        Dim ae = ResolveBoolean(allowEmptyValues)
        If Not ae.HasValue Then
            ' Unset or unrecognised text defaults to rejecting empty cells.
            _allowEmptyValuesResolved = False
        Else
            _allowEmptyValuesResolved = ae.Value
        End If

    End Sub

    Sub New(tableKeyOrName As String,
            columnKeyOrName As String,
            stringOperator As Query.StringOperator,
            mustHaveUniqueValues As Boolean,
            caseSensitive As Boolean,
            allowEmptyValues As Boolean,
            values As List(Of String))
        MyBase.New()
        ' The raw text fields _stringOperator, _caseSensitive and _allowEmptyValues are never set
        ' here, so their properties return Nothing for rules built with this constructor.
        _target = GetTarget(tableKeyOrName, _tableKeyOrName)
        _columnKeyOrName = columnKeyOrName
        _stringOperatorResolved = stringOperator
        _mustHaveUniqueValues = mustHaveUniqueValues
        _caseSensitiveResolved = caseSensitive
        _allowEmptyValuesResolved = allowEmptyValues
        _separator = Me.Separator
        _values = values
    End Sub

    Public ReadOnly Property TableKeyOrName As String
        Get
            Return _tableKeyOrName
        End Get
    End Property

    Public ReadOnly Property ColumnKeyOrName As String
        Get
            Return _columnKeyOrName
        End Get
    End Property

    Public ReadOnly Property Target As ValidationTarget
        Get
            Return _target
        End Get
    End Property

    Public ReadOnly Property MustHaveUniqueValues As Boolean
        Get
            Return _mustHaveUniqueValues
        End Get
    End Property

    Public ReadOnly Property StringOperator As String
        Get
            Return _stringOperator
        End Get
    End Property

    Public ReadOnly Property StringOperatorResolved As Query.StringOperator
        Get
            Return _stringOperatorResolved
        End Get
    End Property

    Public ReadOnly Property CaseSensitive As String
        Get
            Return _caseSensitive
        End Get
    End Property

    Public ReadOnly Property CaseSensitiveResolved As Boolean
        Get
            Return _caseSensitiveResolved
        End Get
    End Property

    Public ReadOnly Property AllowEmptyValues As String
        Get
            Return _allowEmptyValues
        End Get
    End Property

    Public ReadOnly Property AllowEmptyValuesResolved As Boolean
        Get
            Return _allowEmptyValuesResolved
        End Get
    End Property

    Public ReadOnly Property Separator As String
        Get
            Return _separator
        End Get
    End Property

    Public ReadOnly Property Values As List(Of String)
        Get
            Return _values
        End Get
    End Property


    Public Overrides ReadOnly Property IsValid As Boolean
        Get
            If String.IsNullOrEmpty(TableKeyOrName) Then Return False
            If String.IsNullOrEmpty(ColumnKeyOrName) Then Return False
            ' A rule passes with an empty Values list only in unique-values mode; for example, any
            ' other operator with no values gives False, while "must have unique values" with no
            ' values gives True.
            If MustHaveUniqueValues OrElse Values.Count <> 0 Then Return True

            Return False

        End Get
    End Property
End Class
End Namespace
