Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Query


''' <summary>
''' Only required Char properties are checked against the needle rules. An empty value on a required
''' property fails, and everything else is reported as not validated.
''' </summary>
Public Class GroupPropertyValidationResult
    Inherits ItemValidationResultBase

    ''' <summary>
    ''' The parent GroupValidationResult object
    ''' </summary>
    Private _parent As GroupValidationResult


    ''' <summary>
    ''' The dataModel group property
    ''' </summary>
    Private _property As RowGroupProperty


    ''' <summary>
    ''' Determines whether the property is required property
    ''' </summary>
    Private _isRequiredProperty As Boolean


    ''' <summary>
    ''' True if the property must be validated
    ''' </summary>
    Private _isValidatedProperty As Boolean


    ''' <summary>
    ''' The initial string operator
    ''' </summary>
    Private _stringOperator As StringOperator


    ''' <summary>
    ''' The resolved string operator
    ''' </summary>
    Private _stringOperatorResolved As StringOperator


    ''' <summary>
    ''' True if the validation is caseSensitive
    ''' </summary>
    Private _caseSensitive As Boolean


    ''' <summary>
    ''' True if the validation search for values that should not occur
    ''' </summary>
    Private _negative As Boolean


    ''' <summary>
    ''' The list of values to validate against
    ''' </summary>
    Private _needles As HashSet(Of String)


    ''' <summary>
    ''' True if this instance was disposed
    ''' </summary>
    Private _disposed As Boolean

    ''' <summary>
    ''' Judges a group property against its value rule (wrapper); without a rule it is not
    ''' validated.
    ''' </summary>
    Friend Sub New(parent As GroupValidationResult, item As RowGroupProperty, isRequired As Boolean, wrapper As ValuesRowWrapper)
        _parent = parent
        _property = item
        _isRequiredProperty = isRequired
        _isValidatedProperty = wrapper IsNot Nothing
        If wrapper Is Nothing Then
            SetStatus(ValidationStatus.NotValidated)
            Return
        End If
        _stringOperator = wrapper.StringOperator
        _caseSensitive = wrapper.CaseSensitive
        _needles = New HashSet(Of String)(wrapper.StringsValues)
        StringValuesValidator.ResolveOperator(_stringOperator, _stringOperatorResolved, _negative)
        SetStatus(ValidationStatus.Passed)
        SetStatus(GetValueValidationResult(If(item.HasNonEmptyValue, item.Value, Nothing)).Status)
    End Sub


    ''' <summary>
    ''' The property of the group to which this validation refers
    ''' </summary>
    Public ReadOnly Property GroupProperty As RowGroupProperty
        Get
            Return Me._property
        End Get
    End Property


    ''' <summary>
    ''' Determine whether the property is required property
    ''' </summary>
    Public ReadOnly Property IsRequiredProperty As Boolean
        Get
            Return Me._isRequiredProperty
        End Get
    End Property


    ''' <summary>
    ''' Gets the validation result for the cell with given dataModel group property
    ''' </summary>
    ''' <param name="item">The cell value to validate</param>
    ''' <returns>The validation result</returns>
    Public Overrides Function GetValueValidationResult(item As CellValueBase) As ValueValidationResult

        ' This comes before the data type check, so a result without rules never throws, even for
        ' a value of the wrong type.
        If Me.Status = ValidationStatus.NotValidated Then
            Return New ValueValidationResult(ValidationStatus.NotValidated, ValidationResultType.ValueIsNotValidated, My.Resources.ThereAreNoValidationRulesForThisValue, String.Empty)
        End If

        ' A Nothing item skips the type check and is handled by the required-property rule below.
        If item Is Nothing = False AndAlso Me._property.Definition.DataType <> item.DataType Then
            Throw New ArgumentException($"The passed value is not of the same datatype as the validated object. Expected datatype: {Me._property.Definition.DataType}, actual: {item.DataType}", "item")
        End If

        ' Values of non-required properties are never checked, so empty cells there are not
        ' failures.
        If Me._isRequiredProperty = False Then
            Return New ValueValidationResult(ValidationStatus.NotValidated, ValidationResultType.ValueIsNotValidated, My.Resources.NoValidationForValuesOnNonRequiredProperti, String.Empty)

        Else

            ' Nothing stands for an empty cell, which fails only on a required property.
            If item Is Nothing Then
                Return New ValueValidationResult(ValidationStatus.Failed,
                                                 ValidationResultType.EmptyValuesAreNotAllowed, My.Resources.EmptyValuesAreNotAllowed, String.Format(My.Resources.EmptyValuesAreNotAllowedMessage, Me._property.Name))
            End If
            ' Non-empty values of other data types have no rules and are reported as not
            ' validated.
            If Me._property.Definition.DataType <> Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.[String] Then
                Return New ValueValidationResult(ValidationStatus.NotValidated, ValidationResultType.ValueIsNotValidated, My.Resources.NoValidationForNonEmptyNonTextGroupPropert, String.Empty)

            Else

                ' The cast relies on Char cells being StringValue. The check above ensured that
                ' item's data type matches Char.
                Dim stringValue As String = CType(item, CellValues.StringValue).Value

                If StringValuesValidator.ValidateStringValue(stringValue, Me._stringOperator, Me._stringOperatorResolved, Me._caseSensitive, Me._negative, Me._needles) = False Then
                    Return New ValueValidationResult(ValidationStatus.Failed, ValidationResultType.InvalidPropertyValue, My.Resources.InvalidValue, String.Format(My.Resources.InvalidValueMessage, stringValue, Me._property.Name))

                Else
                    Return New ValueValidationResult(ValidationStatus.Passed, ValidationResultType.ValidPropertyValue, My.Resources.ValidValue, String.Format(My.Resources.ValidValueMessage, stringValue, Me._property.Name))
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Repeated calls do nothing. Dropping the parent and property references lets them be
    ''' collected while this object is still held.
    ''' </summary>
    Friend Sub SetDisposed()

        If Me._disposed = False Then
            Me._disposed = True
            Me._parent = Nothing
            Me._property = Nothing

        End If
    End Sub

End Class
