' Describes one condition for grouping rows: which tables and columns to search, which values to
' find, how to compare them, and whether several conditions are combined with AND or OR. Every
' public constructor wraps any single table, column or value argument into a one-element list and
' passes it to one of three initialize overloads: string operator with case sensitivity, numeric
' operator with an optional date, or no operator. The string-operator path checks each find value
' as a regular expression when the operator resolves to regex or notRegex, and moves rejected
' values into InvalidFindValues. The resolving properties turn the stored raw strings into enums
' or booleans and supply defaults where a string is missing.
Option Explicit On

Imports Belritro.Simplebim.Developer.Core.DataCube.Query

Namespace TemplateItem

Partial Public Class DefineGroupBasedOnPropertyValuesPart
    Inherits Template.TemplateItem.TemplateItemBase

    ''' <summary>
    ''' The list passed to the constructor is stored as the same list object, so later changes the
    ''' caller makes to it are seen here; only the private copy constructor makes a new list.
    ''' </summary>
    Dim mColumnKeysOrNames As List(Of String)

    ''' <summary>
    ''' Values of properties in a given table column, represent condition that will be evaluated.
    ''' e.g. FindValue
    ''' </summary>
    Dim mFindValues As List(Of String)

    ''' <summary>
    ''' Maps each find value that failed the regular-expression check to the exception reported for
    ''' it. Every initialize overload creates it, so it is never Nothing after construction, and it
    ''' stays empty for the numeric and plain forms.
    ''' </summary>
    Dim mInvalidFindValues As Dictionary(Of String, Exception)

    ''' <summary>
    ''' String operator represents different types of comparisons to use when evaluating expression.
    ''' e.g. FindStringOperator
    ''' </summary>
    Dim mFindStringOperator As String

    ''' <summary>
    ''' Filed that holds numeric operators
    ''' </summary>
    Dim mFindNumericOperator As String

    ''' <summary>
    ''' If search have to be casesensitive.
    ''' </summary>
    Dim mFindCaseSensitive As String

    ''' <summary>
    ''' Set only by the numeric/date initialize; the other forms leave it Nothing.
    ''' </summary>
    Dim mFindValueDate As Date?

    ''' <summary>
    ''' Filed that define if expressions in the table is combined with AND / OR logic.
    ''' </summary>
    Dim mAndOr As String

    ''' <summary>
    ''' String-operator form for one column and one value; the table list is passed through
    ''' unchanged.
    ''' </summary>
    Public Sub New(tableKeysOrNames As List(Of String), columnKeyOrName As String, findStringOperator As String, findCaseSensitive As String, findValue As String, andOr As String)
        Dim columnKeysOrNames As List(Of String) = New List(Of String)
        Dim findValues As List(Of String) = New List(Of String)

        findValues.Add(findValue)
        columnKeysOrNames.Add(columnKeyOrName)

        initialize(tableKeysOrNames, columnKeysOrNames, findStringOperator, findCaseSensitive, findValues, andOr)
    End Sub

    Public Sub New(tableKeysOrNames As List(Of String), columnKeysOrNames As List(Of String), findStringOperator As String, findCaseSensitive As String, findValue As String, andOr As String)
        Dim findValues As List(Of String) = New List(Of String)
        findValues.Add(findValue)

        initialize(tableKeysOrNames, columnKeysOrNames, findStringOperator, findCaseSensitive, findValues, andOr)
    End Sub

    Public Sub New(tableKeysOrNames As List(Of String), columnKeysOrNames As List(Of String), findStringOperator As String, findCaseSensitive As String, findValues As List(Of String), andOr As String)
        initialize(tableKeysOrNames, columnKeysOrNames, findStringOperator, findCaseSensitive, findValues, andOr)
    End Sub

    ' Constructor for condition based on table NUMBER or DATE PROPERTY.
    Public Sub New(tableKeyOrName As String, columnKeyOrName As String, findNumericOperator As String, findValue As String, findValueDate As Date?, andOr As String)
        ' Numeric/date form for one table, column and value, each wrapped in its own one-element
        ' list.
        Dim tableKeysOrNames As List(Of String) = New List(Of String)
        Dim columnKeysOrNames As List(Of String) = New List(Of String)
        Dim findValues As List(Of String) = New List(Of String)

        tableKeysOrNames.Add(tableKeyOrName)
        columnKeysOrNames.Add(columnKeyOrName)
        findValues.Add(findValue)

        initialize(tableKeysOrNames, columnKeysOrNames, findNumericOperator, findValues, findValueDate, andOr)
    End Sub

    Public Sub New(tableKeysOrNames As List(Of String), columnKeyOrName As String, findNumericOperator As String, findValue As String, findValueDate As Date?, andOr As String)
        Dim columnKeysOrNames As List(Of String) = New List(Of String)
        Dim findValues As List(Of String) = New List(Of String)

        columnKeysOrNames.Add(columnKeyOrName)
        findValues.Add(findValue)

        initialize(tableKeysOrNames, columnKeysOrNames, findNumericOperator, findValues, findValueDate, andOr)
    End Sub

    Public Sub New(tableKeysOrNames As List(Of String), columnKeysOrNames As List(Of String), findNumericOperator As String, findValue As String, findValueDate As Date?, andOr As String)
        Dim findValues As List(Of String) = New List(Of String)
        findValues.Add(findValue)

        initialize(tableKeysOrNames, columnKeysOrNames, findNumericOperator, findValues, findValueDate, andOr)
    End Sub

    Public Sub New(tableKeysOrNames As List(Of String), columnKeysOrNames As List(Of String), findNumericOperator As String, findValues As List(Of String), findValueDate As Date?, andOr As String)
        initialize(tableKeysOrNames, columnKeysOrNames, findNumericOperator, findValues, findValueDate, andOr)
    End Sub

    ''' <summary>
    ''' Plain form with no operator, so the string operator, numeric operator and case-sensitivity
    ''' strings all stay Nothing.
    ''' </summary>
    Public Sub New(tableKeysOrNames As List(Of String), columnKeyOrName As String, findValue As String, andOr As String)
        Dim columnKeysOrNames As List(Of String) = New List(Of String)
        Dim findValues As List(Of String) = New List(Of String)

        findValues.Add(findValue)
        columnKeysOrNames.Add(columnKeyOrName)

        initialize(tableKeysOrNames, columnKeysOrNames, findValues, andOr)
    End Sub

    Public Sub New(tableKeysOrNames As List(Of String), columnKeysOrNames As List(Of String), findValue As String, andOr As String)
        Dim findValues As List(Of String) = New List(Of String)
        findValues.Add(findValue)

        initialize(tableKeysOrNames, columnKeysOrNames, findValues, andOr)
    End Sub

    Public Sub New(tableKeysOrNames As List(Of String), columnKeysOrNames As List(Of String), findValues As List(Of String), andOr As String)
        initialize(tableKeysOrNames, columnKeysOrNames, findValues, andOr)
    End Sub

    ''' <summary>
    ''' mFindStringOperator must be assigned before the regex check below, because
    ''' FindStringOperatorResolved reads that field.
    ''' </summary>
    Private Sub initialize(tableKeysOrNames As List(Of String), columnsKeysOrNames As List(Of String), findStringOperator As String, findCaseSensitive As String, findValues As List(Of String), andOr As String)
        Me.TableKeysOrNames = tableKeysOrNames
        Me.mColumnKeysOrNames = columnsKeysOrNames
        Me.mFindStringOperator = findStringOperator
        Me.mFindCaseSensitive = findCaseSensitive
        Me.mAndOr = andOr
        Me.mInvalidFindValues = New Dictionary(Of String, Exception)

        ' Ensure regular expressions are valid.
        Dim regEx As System.Exception = Nothing
        If Me.FindStringOperatorResolved = StringOperator.regex OrElse Me.FindStringOperatorResolved = StringOperator.notRegex Then
            ' Only values that pass the check are kept, in their original order. For example, with
            ' values A, B, B where B fails, FindValues becomes {A} and InvalidFindValues holds a
            ' single entry for B, because ContainsKey skips the repeat.
            Me.mFindValues = New List(Of String)(findValues.Count)

            For Each item As String In findValues
                If Belritro.Simplebim.Developer.Core.Application.IsRegularExpressionValid(item, regEx) Then
                    Me.mFindValues.Add(item)
                Else
                    If Not mInvalidFindValues.ContainsKey(item) Then
                        Me.mInvalidFindValues.Add(item, regEx)
                    End If
                End If
            Next
        Else
            ' For other operators the caller's list is kept as it is, without any filtering.
            Me.mFindValues = findValues
        End If
    End Sub

    ''' <summary>
    ''' The numeric form leaves mFindStringOperator and mFindCaseSensitive as Nothing; values are
    ''' not validated here.
    ''' </summary>
    Private Sub initialize(tableKeysOrNames As List(Of String), columnKeysOrNames As List(Of String), findNumericOperator As String, findValues As List(Of String), findValueDate As Date?, andOr As String)
        Me.TableKeysOrNames = tableKeysOrNames
        Me.mColumnKeysOrNames = columnKeysOrNames
        Me.mFindNumericOperator = findNumericOperator
        Me.mFindValues = findValues
        Me.mFindValueDate = findValueDate
        Me.mAndOr = andOr
        Me.mInvalidFindValues = New Dictionary(Of String, Exception)
    End Sub

    Private Sub initialize(tableKeysOrNames As List(Of String), columnKeysOrNames As List(Of String), findValues As List(Of String), andOr As String)
        Me.TableKeysOrNames = tableKeysOrNames
        Me.mColumnKeysOrNames = columnKeysOrNames
        Me.mFindValues = findValues
        Me.mAndOr = andOr
        Me.mInvalidFindValues = New Dictionary(Of String, Exception)
    End Sub


    ''' <summary>
    ''' Returns a new part built by the private copy constructor at the end of the class.
    ''' </summary>
    Public Function Clone() As Template.TemplateItem.DefineGroupBasedOnPropertyValuesPart
        Return New Template.TemplateItem.DefineGroupBasedOnPropertyValuesPart(Me)
    End Function

    ''' <summary>
    ''' This is the only list that callers can replace after construction; IsValid reads its Count.
    ''' </summary>
    Public Property TableKeysOrNames As List(Of String)

    Public ReadOnly Property ColumnKeysOrNames As List(Of String)
        Get
            Return Me.mColumnKeysOrNames
        End Get
    End Property

    Public ReadOnly Property FindStringOperator As String
        Get
            Return mFindStringOperator
        End Get
    End Property

    ''' <summary>
    ''' Return string operator as StringOperator enum value.
    ''' </summary>
    Public ReadOnly Property FindStringOperatorResolved As StringOperator
        Get
            Return ResolveStringOperator(FindStringOperator)
        End Get
    End Property

    ''' <summary>
    '''  Return Numeric Operator as string.
    ''' </summary>
    Public ReadOnly Property FindNumericOperator As String
        Get
            Return Me.mFindNumericOperator
        End Get
    End Property

    ''' <summary>
    ''' Return Numeric operator as NumericOperator enum value.
    ''' </summary>
    Public ReadOnly Property FindNumericOperatorResolved As NumericOperator
        Get
            Return ResolveNumericOperator(FindNumericOperator)
        End Get
    End Property

    Public ReadOnly Property FindCaseSensitive As String
        Get
            Return mFindCaseSensitive
        End Get
    End Property

    Public ReadOnly Property FindCaseSensitiveResolved As Boolean
        Get
            ' When ResolveBoolean yields no value, the fallback below makes searches
            ' case-sensitive by default.
            Dim caseSensitive As Boolean? = ResolveBoolean(FindCaseSensitive)
            If caseSensitive.HasValue Then
                Return caseSensitive.Value
            End If

            Return True
        End Get
    End Property

    Public ReadOnly Property FindValues As List(Of String)
        Get
            Return Me.mFindValues
        End Get
    End Property

    ''' <summary>
    '''  Returns InvalidFindValues listed as regular expressions.
    ''' </summary>
    Public ReadOnly Property InvalidFindValues As Dictionary(Of String, Exception)
        Get
            Return Me.mInvalidFindValues
        End Get
    End Property

    ''' <summary>
    ''' Value to be used as property value condition. Property value is searched for this value.
    ''' </summary>
    Public ReadOnly Property FirstFindValueAsString As String
        Get
            ' An empty list gives String.Empty, so callers get an empty string rather than an
            ' exception.
            If FindValues.Count <> 0 Then
                Return FindValues.First()
            Else
                Return String.Empty
            End If
        End Get
    End Property

    Public ReadOnly Property FindValueDate As Date?
        Get
            Return Me.mFindValueDate
        End Get
    End Property

    Public ReadOnly Property AndOr As String
        Get
            ' A Nothing or empty value falls back to "Or".
            If Not String.IsNullOrEmpty(Me.mAndOr) Then
                Return Me.mAndOr
            End If

            Return "Or"
        End Get
    End Property
    Public ReadOnly Property UseAndLogic As Boolean
        Get
            ' The comparison is done on the lower-cased text, so "OR" and "Or" both select OR
            ' logic, while any other text, such as "And" or "x", selects AND.
            If AndOr.ToLower() = "or" Then
                Return False
            End If
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property IsValid As Boolean
        Get
            ' Only the table list is checked, so a part with no columns or no find values is still
            ' valid.
            If TableKeysOrNames.Count <= 0 Then
                Return False
            End If
            Return True
        End Get
    End Property

    Public ReadOnly Property HasQuery As Boolean
        Get
            ' True once a caller assigns Query; none of the constructors set it, apart from the
            ' copy constructor.
            Return Me.Query IsNot Nothing
        End Get
    End Property

    Public Property Query As ModelRowQuery

    ''' <summary>
    ''' Copy for Clone: the lists are copied, the query is shared.
    ''' </summary>
    Private Sub New(other As DefineGroupBasedOnPropertyValuesPart)
        ' The list fields are copied only when the source list is not Nothing, so a Nothing list
        ' stays Nothing in the copy.
        Me.TableKeysOrNames = If(other.TableKeysOrNames Is Nothing, Nothing, New List(Of String)(other.TableKeysOrNames))
        Me.mColumnKeysOrNames = If(other.mColumnKeysOrNames Is Nothing, Nothing, New List(Of String)(other.mColumnKeysOrNames))
        Me.mFindValues = If(other.mFindValues Is Nothing, Nothing, New List(Of String)(other.mFindValues))
        ' No Nothing check is needed here, because every initialize overload creates this
        ' dictionary. The exceptions themselves are the same objects in both parts.
        Me.mInvalidFindValues = New Dictionary(Of String, Exception)(other.mInvalidFindValues)
        Me.mFindStringOperator = other.mFindStringOperator
        Me.mFindNumericOperator = other.mFindNumericOperator
        Me.mFindCaseSensitive = other.mFindCaseSensitive
        Me.mFindValueDate = other.mFindValueDate
        Me.mAndOr = other.mAndOr
        Me.Query = other.Query
    End Sub
End Class
End Namespace
