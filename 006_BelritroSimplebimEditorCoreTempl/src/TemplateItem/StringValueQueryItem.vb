Imports Belritro.Simplebim.Developer.Core.DataCube.Query


Namespace TemplateItem
''' <summary>
''' TemplateItem - checks if a string value is compared to one or more values specified in the template
''' </summary>
Public Class StringValueQueryItem
    Inherits PropertyValueQueryItemBase

    Sub New(identityKeysOrNames As IEnumerable(Of String), [operator] As String, caseSensitive As Boolean)
        MyBase.New(identityKeysOrNames)

        'check if operator is correct
        _operatorString = [operator]
        ' Validity is fixed here. Setting Operator later does not change IsValid.
        _isValid = True
        ' A blank operator falls back to Equal. Any other text must resolve, or the item is
        ' marked invalid.
        If String.IsNullOrWhiteSpace(_operatorString) Then
            _operatorEnum = StringOperator.Equal
        Else
            _operatorEnum = TemplateItemBase.ResolveStringOperator(_operatorString)
            If _operatorEnum = StringOperator.Unknown Then _isValid = False
        End If

        _useCaseSensitiveComparison = caseSensitive
        If _useCaseSensitiveComparison Then
            _valuesEvaluated = New HashSet(Of String)
        Else
            _valuesEvaluated = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        End If
    End Sub


    Private ReadOnly _operatorString As String

    ''' <summary>
    ''' Gets the operator string of the query item as specified in the template
    ''' </summary>
    Public ReadOnly Property OperatorString As String
        Get
            Return _operatorString
        End Get
    End Property

    Private _operatorEnum As StringOperator

    ''' <summary>
    ''' Gets or sets the preferred operator to check against
    ''' </summary>
    Public Property [Operator] As StringOperator
        Get
            Return _operatorEnum
        End Get
        Set(value As StringOperator)
            _operatorEnum = value
        End Set
    End Property

    Private ReadOnly _isValid As Boolean
    ''' <summary>
    ''' Reflects only the operator check made in the constructor.
    ''' </summary>
    Public Overrides ReadOnly Property IsValid As Boolean
        Get
            Return _isValid
        End Get
    End Property

    Private _useCaseSensitiveComparison As Boolean

    Public Property CaseSensitive As Boolean
        Get
            Return _useCaseSensitiveComparison
        End Get
        Set(value As Boolean)
            _useCaseSensitiveComparison = value
        End Set
    End Property


    Private ReadOnly _valuesEvaluated As HashSet(Of String)

    ''' <summary>
    ''' Gets the filtered values against which a property value is checked
    ''' </summary>
    Public ReadOnly Property Values As HashSet(Of String)
        Get
            Return _valuesEvaluated
        End Get
    End Property

    ''' <summary>
    ''' Duplicate values collapse into one entry because the set keeps each value once. A null
    ''' sequence throws.
    ''' </summary>
    Public Sub AddValues(values As IEnumerable(Of String))
        For Each v In values
            _valuesEvaluated.Add(v)
        Next
    End Sub

End Class
End Namespace
