' Holds the validation outcome for one column of a row-view group and answers per-cell queries
' against it. The constructor decides the column-level status once. Columns the parent does not
' require for the group's identity are marked not validated. Other columns are checked for
' filtered-in empty rows and, when a value rule row exists, through a StringValuesValidator built
' from the group's filtered-in value index. GetValueValidationResult then reuses that index and
' validator to explain single cell values. SetDisposed drops the references to the parent, index
' and validator, so per-value queries belong before it is called.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView

''' <summary>
''' Describes the validation result for particular group of cell values.
''' </summary>
Public Class GroupColumnValidationResult
    Inherits ItemValidationResultBase

    Private _parent As GroupValidationResult

    Private _index As RowViewGroupColumnValueIndex
    Private _column As RowViewGroupColumn

    Private _isRequiredIdentity As Boolean

    Private _isEmptyValuesAllowed As Boolean
    Private _hasFilteredInEmptyValues As Boolean

    Private _isValidatedColumn As Boolean
    Private _stringValueValidator As StringValuesValidator

    ''' <summary>
    ''' Judges a group column: a column required by the group's rules is validated against its
    ''' value rule and fails on disallowed empty values or rejected values.
    ''' </summary>
    Friend Sub New(parent As GroupValidationResult, column As RowViewGroupColumn)
        _parent = parent
        _column = column
        ' The index covers only filtered-in rows, so emptiness and values are judged on the rows
        ' the group currently shows.
        _index = parent.Group.GetFilteredInColumnValueIndex(column)
        _isRequiredIdentity = parent.Parent.IsGroupColumnRequired(parent.Group, column.Identity)
        _isValidatedColumn = _isRequiredIdentity
        ' The early return leaves the validator Nothing and _isEmptyValuesAllowed False; only the
        ' NotValidated status matters for such a column.
        If Not _isValidatedColumn Then
            SetStatus(ValidationStatus.NotValidated)
            Return
        End If
        _hasFilteredInEmptyValues = _index.HasEmptyValueRows
        Dim wrapper As ValuesRowWrapper = Nothing
        ' Without a rule row for this group and column, no validator is made and empty values
        ' count as disallowed. For example, a required column with one filtered-in empty row and
        ' no rule ends Failed.
        If New ValuesTableWrapper(parent.ModelView.Model).TryGetExistingRowWrapper(parent.Group, column.Identity.SourceKey, ValuesType.AllowedOrNotAllowed, ValidationTarget.TableOrDefault, wrapper) Then
            _stringValueValidator = StringValuesValidator.GetInstance(_index, parent.Parent.IncludeExclude, wrapper)
            _isEmptyValuesAllowed = _stringValueValidator.EmptyValuesAreAllowed
        End If
        ' Failed needs either empty rows that the rule does not allow or at least one value the
        ' validator rejected. Values left in the not-validated set do not fail the column.
        If (_hasFilteredInEmptyValues AndAlso Not _isEmptyValuesAllowed) OrElse
            (_stringValueValidator IsNot Nothing AndAlso _stringValueValidator.HasFailedValues) Then
            SetStatus(ValidationStatus.Failed)
        Else
            SetStatus(ValidationStatus.Passed)
        End If
    End Sub

    ''' <summary>
    ''' Gets the attached GroupColumn.
    ''' </summary>
    Public ReadOnly Property GroupColumn As RowViewGroupColumn
        Get
            Return Me._column
        End Get
    End Property

    ''' <summary>
    ''' Gets the value that shows is the column from the group required i.e. part of the identity of DataObjects (elements).
    ''' </summary>
    Public ReadOnly Property IsRequiredColumn As Boolean
        Get
            Return Me._isRequiredIdentity
        End Get
    End Property

    ''' <summary>
    ''' Gets the value validation result for the CellValue.
    ''' </summary>
    ''' <param name="item">CellValue</param>
    Public Overrides Function GetValueValidationResult(item As DataModel.CellValueBase) As ValueValidationResult
        ' Columns judged not validated in the constructor answer every cell the same way, before
        ' any type check.
        If Me.Status = ValidationStatus.NotValidated Then
            Return New ValueValidationResult(ValidationStatus.NotValidated,
                                             ValidationResultType.ValueIsNotValidated,
                                             My.Resources.ValueIsnonvalidatedMessage,
                                             String.Empty)
        End If

        ' A Nothing item skips the type check. Otherwise a cell whose data type differs from the
        ' indexed column's throws instead of being judged.
        If Not item Is Nothing AndAlso Me._index.ColumnType <> item.DataType Then
            Throw New ArgumentException(String.Format(My.Resources.ColumnCellValueTypeMismatchException, Me._index.ColumnType, item.DataType), My.Resources.InvalidOperationException)
        End If

        If Not Me._isRequiredIdentity Then
            Return New ValueValidationResult(ValidationStatus.NotValidated,
                                             ValidationResultType.ValueIsNotValidated,
                                             My.Resources.ColumnIsNotPartOfTheIdentityReasonMessage,
                                             String.Empty)
        End If

        ' A Nothing cell stands for an empty value. It is judged only by the rule's empty-value
        ' setting, and the failure reason names the column.
        If item Is Nothing Then
            If Me._isEmptyValuesAllowed Then
                Return New ValueValidationResult(ValidationStatus.Passed,
                                                 ValidationResultType.EmptyValuesAreAllowed,
                                                 My.Resources.EmptyValuesAreAllowedReasonMessage,
                                                 String.Empty)
            Else
                Return New ValueValidationResult(ValidationStatus.Failed,
                                                 ValidationResultType.EmptyValuesAreNotAllowed,
                                                 My.Resources.EmptyValuesAreNotAllowedReasonMessage,
                                                 String.Format(My.Resources.RequiredPropertyHasEmptyValues, Me._index.ColumnIdentity.Name))
            End If
        End If

        ' Only string columns are checked past emptiness, and this check is also what makes the
        ' DirectCast below valid.
        If Me._index.ColumnType <> ColumnType.String Then
            Return New ValueValidationResult(ValidationStatus.NotValidated,
                                             ValidationResultType.ValueIsNotValidated,
                                             My.Resources.ColumnIsTypeOfThatCanBeValidatedReasonMessage,
                                             String.Empty)
        End If

        Dim stringValue As String = DirectCast(item, StringValue).Value

        ' No rule row, or a rule with neither allowed values nor uniqueness, leaves the value not
        ' validated.
        If Not (Me._stringValueValidator.IsValid AndAlso Me._stringValueValidator.HasValidation) Then
            Return New ValueValidationResult(ValidationStatus.NotValidated,
                                             ValidationResultType.ValueIsNotValidated,
                                             My.Resources.ValueIsnonvalidatedMessage,
                                             String.Format(My.Resources.NoValidDefinedForThePropertyMessage, Me._index.ColumnIdentity.Name))
        End If

        ' PassedValues holds the index values that the validator accepted at construction. A value
        ' the rule rejected, a value held by several rows under uniqueness, or a value absent from
        ' the index falls through to Failed.
        If Me._stringValueValidator.PassedValues.Contains(stringValue) Then
            Return New ValueValidationResult(ValidationStatus.Passed,
                                             ValidationResultType.ValidPropertyValue,
                                             My.Resources.ValueIsValidMessage,
                                             String.Format(My.Resources.PropertyValueIsValidReasonMessage, stringValue, Me._index.ColumnIdentity.Name))
        End If

        Return New ValueValidationResult(ValidationStatus.Failed,
                                         ValidationResultType.InvalidPropertyValue,
                                         My.Resources.ValueIsInvalidMessage,
                                         String.Format(My.Resources.ValueIsNotAllowedForThePropertyReasonMessage, stringValue, Me._index.ColumnIdentity.Name))
    End Function

    Private _disposed As Boolean

    ''' <summary>
    ''' Runs only once, and repeated calls return at once. _column stays set, so GroupColumn still
    ''' answers after disposal.
    ''' </summary>
    Friend Sub SetDisposed()
        If Not Me._disposed Then
            Me._disposed = True
        Else
            Return
        End If

        Me._parent = Nothing
        Me._index = Nothing
        Me._stringValueValidator = Nothing
    End Sub

End Class
