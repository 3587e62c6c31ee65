' Turns the validation rules of a model view into status results for one row group and for one
' table-view column. A GroupValidationResult is built by ModelViewValidationEngine for a
' RowViewGroup. It creates and keeps a child result for each filtered-in column and for each
' distinct group property identity, then folds their statuses into one status and a readable
' message. A TableViewColumnValidationResult fixes its status once in its constructor from
' include/exclude and requirement checks plus a StringValuesValidator, and later answers per-value
' checks and which rows to show. Both drop their references through SetDisposed; for groups, the
' engine calls it when it removes a cached result.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

''' <summary>
''' Status is fixed at construction. When the group changes, the engine discards this object and
''' builds a new one instead of updating it.
''' </summary>
Public Class GroupValidationResult
    Inherits ValidationResultBase

    ''' <summary>
    ''' Owning engine, used for requirement lookups and property wrappers during construction and
    ''' for ModelView afterwards; SetDisposed clears it.
    ''' </summary>
    Private _parent As ModelViewValidationEngine
    Private _group As RowViewGroup
    ''' <summary>
    ''' Holds one child result per column that was filtered in at construction; lookups for any
    ''' other column fall back to an uncached result.
    ''' </summary>
    Private _groupColumnResults As Dictionary(Of RowViewGroupColumn, GroupColumnValidationResult)
    ''' <summary>
    ''' Keyed by property identity rather than by property object, so group properties sharing an
    ''' identity share one entry and only the first of them is judged.
    ''' </summary>
    Private _groupPropertyResults As Dictionary(Of IdentityBase, GroupPropertyValidationResult)
    ''' <summary>
    ''' Each flag becomes True as soon as one child result reports itself required, and it never
    ''' returns to False.
    ''' </summary>
    Private _hasRequiredColumns As Boolean
    Private _hasRequiredProperties As Boolean
    Private _disposed As Boolean

    ''' <summary>
    ''' Judges a row group: its filtered-in columns and its group properties each get a stored
    ''' result; the group fails when one of them fails.
    ''' </summary>
    Friend Sub New(parent As ModelViewValidationEngine, group As RowViewGroup, validate As Boolean)
        _parent = parent
        _group = group
        _groupColumnResults = New Dictionary(Of RowViewGroupColumn, GroupColumnValidationResult)
        _groupPropertyResults = New Dictionary(Of IdentityBase, GroupPropertyValidationResult)
        ' With validate False, which the engine passes when there are no validation rules, both
        ' dictionaries stay empty, the status is NotValidated and no message is set.
        If Not validate Then
            SetStatus(ValidationStatus.NotValidated)
            Return
        End If
        ' Names collected here feed the message. Columns can add to both lists, while group
        ' properties only ever add to the failed list.
        Dim failed As New List(Of String)
        Dim warnings As New List(Of String)
        For Each column As RowViewGroupColumn In group.FilteredInColumns
            Dim columnResult As New GroupColumnValidationResult(Me, column)
            _groupColumnResults.Add(column, columnResult)
            If columnResult.IsRequiredColumn Then _hasRequiredColumns = True
            If columnResult.Status = ValidationStatus.Failed Then failed.Add(column.Name)
            If columnResult.Status = ValidationStatus.Warning Then warnings.Add(column.Name)
        Next
        For Each groupProperty As RowGroupProperty In group.ModelGroup.GroupProperties
            Dim identity = groupProperty.Definition.Identity
            ' A repeated identity is skipped so that Dictionary.Add cannot throw on a duplicate
            ' key.
            If _groupPropertyResults.ContainsKey(identity) Then Continue For
            Dim wrapper As ValuesRowWrapper = Nothing
            ' The Boolean result is ignored. When no matching values row exists, wrapper stays
            ' Nothing and the property result is built without one.
            parent.TryGetGroupPropertyWrapper(group, identity, wrapper)
            Dim propertyResult As New GroupPropertyValidationResult(Me, groupProperty, parent.IsGroupPropertyRequired(group, identity), wrapper)
            _groupPropertyResults.Add(identity, propertyResult)
            If propertyResult.IsRequiredProperty Then _hasRequiredProperties = True
            If propertyResult.Status = ValidationStatus.Failed Then failed.Add(groupProperty.Name)
        Next
        ' Failure outranks warning. With 1 failed column and 2 warning columns, the status is
        ' Failed and the message lists the failure, then the warnings under their own heading.
        If failed.Count > 0 Then
            SetStatus(ValidationStatus.Failed)
            SetValidationMessage(GetValidationFailed(group.Name, failed, warnings))
        ElseIf warnings.Count > 0 Then
            SetStatus(ValidationStatus.Warning)
            SetValidationMessage(GetValidationWarning(group.Name, warnings))
        Else
            SetStatus(ValidationStatus.Passed)
        End If
    End Sub

    Friend ReadOnly Property ModelView As DataModelView.ModelView
        Get
            Return _parent.ModelView
        End Get
    End Property

    Friend ReadOnly Property Parent As ModelViewValidationEngine
        Get
            Return _parent
        End Get
    End Property

    Friend ReadOnly Property Group As RowViewGroup
        Get
            Return _group
        End Get
    End Property

#Region "Properties"

    Public ReadOnly Property HasRequiredColumns As Boolean
        Get
            Return _hasRequiredColumns
        End Get
    End Property

    ''' <summary>
    ''' Returns the cached child when the column was filtered in at construction. Otherwise it
    ''' builds a fresh result on each call without storing it, so two calls can return different
    ''' instances.
    ''' </summary>
    Public Function GetGroupColumnValidationResult(item As RowViewGroupColumn) As GroupColumnValidationResult
        Dim result As GroupColumnValidationResult

        Dim columnResult As GroupColumnValidationResult = Nothing
        If _groupColumnResults.TryGetValue(item, columnResult) Then
            result = columnResult
        Else
            result = New GroupColumnValidationResult(Me, item)
        End If
        Return result
    End Function

    Public ReadOnly Property HasRequiredProperties As Boolean
        Get
            Return _hasRequiredProperties
        End Get
    End Property

    ''' <summary>
    ''' The lookup uses the property's identity, matching how the constructor keyed the dictionary.
    ''' A miss yields a new, unstored result marked not required and without a wrapper.
    ''' </summary>
    Public Function GetGroupPropertyValidationResult(item As RowGroupProperty) As GroupPropertyValidationResult
        Dim result As GroupPropertyValidationResult

        Dim propertyResult As GroupPropertyValidationResult = Nothing
        If _groupPropertyResults.TryGetValue(item.Definition.Identity, propertyResult) Then
            result = propertyResult
        Else
            result = New GroupPropertyValidationResult(Me, item, False, Nothing)
        End If
        Return result
    End Function

#End Region

#Region "Validation functions"

    ''' <summary>
    ''' Builds the heading from a resource format with the group name, then adds one indented line
    ''' per failed name, capped at ten. The check for i = 10 runs before the eleventh name is added,
    ''' so 13 names give ten lines plus a line reporting 3 others, while exactly 10 names give no
    ''' extra line.
    ''' </summary>
    Private Function GetValidationFailed(tableName As String, failedColumns As List(Of String), warningColumns As List(Of String)) As String
        Dim result As String = String.Format(My.Resources.PropertiesOfObjectGroupXFailed, tableName)

        Dim i As Integer = 0
        For Each failedColumn In failedColumns
            If i = 10 Then
                result &= String.Format(My.Resources.X0AndX1Others, Environment.NewLine, failedColumns.Count - 10)
                Exit For
            End If

            result &= String.Format("{0} {1}", Environment.NewLine, failedColumn.Trim)
            i += 1
        Next


        ' Warnings are appended after a blank line, using the same formatting as a warning-only
        ' message.
        If warningColumns.Count > 0 Then
            result &= Environment.NewLine & Environment.NewLine
            result &= GetValidationWarning(tableName, warningColumns)
        End If
        Return result
    End Function

    Private Function GetValidationWarning(tableName As String, warningColumns As List(Of String)) As String
        Dim result As String = String.Format(My.Resources.PropertiesOfObjectGroupXHaveWarnings, tableName)

        ' An Integer defaults to 0, so this counter starts the same way as the one in
        ' GetValidationFailed.
        Dim i As Integer
        For Each failedColumn In warningColumns
            If i = 10 Then
                result &= String.Format(My.Resources.X0AndX1Others, Environment.NewLine, warningColumns.Count - 10)
                Exit For
            End If

            result &= String.Format("{0} {1}", Environment.NewLine, failedColumn.Trim)
            i += 1
        Next

        Return result
    End Function

#End Region

#Region "Disposed"

    Public ReadOnly Property IsDisposed As Boolean
        Get
            Return _disposed
        End Get
    End Property

    ''' <summary>
    ''' Only the first call has any effect. Child results are disposed before the dictionaries are
    ''' dropped, and the engine skips cached group results whose IsDisposed is True.
    ''' </summary>
    Friend Sub SetDisposed()
        If Not _disposed Then
            _disposed = True

            _parent = Nothing
            _group = Nothing

            If (_groupColumnResults IsNot Nothing) Then
                For Each columnResult In _groupColumnResults
                    columnResult.Value.SetDisposed()
                Next
                _groupColumnResults = Nothing
            End If

            If (_groupPropertyResults IsNot Nothing) Then
                For Each propertyResult In _groupPropertyResults
                    propertyResult.Value.SetDisposed()
                Next
                _groupPropertyResults = Nothing
            End If
        End If
    End Sub

#End Region

End Class


''' <summary>
''' Status is decided once in the constructor. GetValueValidationResult and GetResultRows then
''' answer questions about individual values and rows against the same rules.
''' </summary>
Public Class TableViewColumnValidationResult
    Inherits ItemValidationResultBase

    Private _parent As TableViewValidationResult
    Private _column As ColumnView
    ''' <summary>
    ''' The required and included flags are captured at construction and are not refreshed if the
    ''' column's status changes later.
    ''' </summary>
    Private _isRequiredColumn As Boolean
    Private _isIncludedColumn As Boolean
    Private _isEmptyValuesAllowed As Boolean
    Private _hasFilteredInEmptyValues As Boolean
    Private _isValidatedColumn As Boolean
    ''' <summary>
    ''' Created only for validated String columns; it stays Nothing for other column types and for
    ''' columns that are not validated.
    ''' </summary>
    Private _stringValueValidator As StringValuesValidator

    ''' <summary>
    ''' Judges one column of a table view: only an included, required column is validated; it fails
    ''' on empty values its rule does not allow or on values its rule rejects.
    ''' </summary>
    Friend Sub New(parent As TableViewValidationResult, column As ColumnView, validate As Boolean)
        _parent = parent
        _column = column
        ' parent.Parent is the engine, which owns the include/exclude engine and the
        ' required-column test.
        _isIncludedColumn = parent.Parent.IncludeExclude.IsColumnViewIncluded(column)
        _isRequiredColumn = parent.Parent.IsColumnViewRequired(column)
        ' Only a column that is included, required and asked to validate gets a status other than
        ' NotValidated.
        _isValidatedColumn = validate AndAlso _isIncludedColumn AndAlso _isRequiredColumn
        If Not _isValidatedColumn Then
            SetStatus(ValidationStatus.NotValidated)
            Return
        End If
        _hasFilteredInEmptyValues = column.GetIndex(False).HasEmptyFilteredInValue
        If column.ColumnType = ColumnType.String Then
            _stringValueValidator = StringValuesValidator.GetInstance(column.Table.Key, column.Key, ValidationTarget.TableOrDefault, parent.Parent.IncludeExclude)
        End If
        ' Without a string validator, empty values are never allowed. A validated non-String
        ' column therefore fails as soon as its index reports a filtered-in empty value.
        _isEmptyValuesAllowed = _stringValueValidator IsNot Nothing AndAlso _stringValueValidator.EmptyValuesAreAllowed
        ' Failure needs either a disallowed filtered-in empty value or at least one value the
        ' string validator rejects; anything else passes.
        If (_hasFilteredInEmptyValues AndAlso Not _isEmptyValuesAllowed) OrElse
            (_stringValueValidator IsNot Nothing AndAlso _stringValueValidator.HasFailedValues) Then
            SetStatus(ValidationStatus.Failed)
        Else
            SetStatus(ValidationStatus.Passed)
        End If
    End Sub
    Private _disposed As Boolean

#Region "Properties"

    Public ReadOnly Property Column As ColumnView
        Get
            Return _column
        End Get
    End Property

    Public ReadOnly Property IsRequiredColumn As Boolean
        Get
            Return _isRequiredColumn
        End Get
    End Property

    Public ReadOnly Property IsIncludedColumn As Boolean
        Get
            Return _isIncludedColumn
        End Get
    End Property

#End Region

    ''' <summary>
    ''' The checks run in order: a type mismatch throws; an excluded or non-required column reports
    ''' NotValidated; a missing value is judged by the empty-value rule; non-String columns are not
    ''' validated; only then is the string checked against the validator's passed values.
    ''' </summary>
    Public Overrides Function GetValueValidationResult(item As CellValueBase) As ValueValidationResult
        Dim result As ValueValidationResult
        Dim value As String

#Region "Preconditions"

        ' A Nothing item stands for an empty cell and bypasses the type check.
        If (item IsNot Nothing) AndAlso (_column.ColumnType <> item.DataType) Then
            Throw New ArgumentException(String.Format(My.Resources.ValueOfDataTypeCanNotBeValidatedByAValueRuleOfColumnTypeX0, _column.ColumnType, item.DataType), "item")
        End If

        If Not _isIncludedColumn Then
            result = New ValueValidationResult(ValidationStatus.NotValidated, ValidationResultType.ValueIsNotValidated, "ValueRuleIsIgnored", String.Empty)
            Return result

        ElseIf Not _isRequiredColumn Then
            Return New ValueValidationResult(ValidationStatus.NotValidated, ValidationResultType.ValueIsNotValidated, My.Resources.RequiredPropertyDoesNotHaveAnyEmptyValues, String.Empty)
        End If

        If (item Is Nothing) Then
            If _isEmptyValuesAllowed Then
                Return New ValueValidationResult(ValidationStatus.Passed, ValidationResultType.EmptyValuesAreAllowed, My.Resources.PropertyAllowsEmptyValues, String.Empty)
            Else
                Return New ValueValidationResult(ValidationStatus.Failed, ValidationResultType.EmptyValuesAreNotAllowed, My.Resources.EmptyValuesAreNotAllowed, String.Format("Property {0} is not allowed to have empty values.", _column.Name))
            End If
        End If

        If _column.ColumnType <> ColumnType.String Then
            Return New ValueValidationResult(ValidationStatus.NotValidated, ValidationResultType.ValueIsNotValidated, "Value type of property is not supported.", String.Empty)
        Else
            value = DirectCast(item, StringValue).Value
        End If

        ' A rule that is invalid or has no validation yields NotValidated rather than failing
        ' every value.
        If Not _stringValueValidator.IsValid OrElse Not _stringValueValidator.HasValidation Then
            Return New ValueValidationResult(ValidationStatus.NotValidated, ValidationResultType.ValueIsNotValidated, "PropertyRuleIsNotValidated", String.Format("Values of property {0} are not validated because property rule is rule is not valid or contains contradictory input. Check if property rule has mutual exclusive inputs like: value equals 'abc' and value equals '123'", _column.Name))
        Else
            ' The value is looked up in PassedValues as it is; it is not trimmed or case-folded
            ' here.
            If _stringValueValidator.PassedValues.Contains(value) Then
                Return New ValueValidationResult(ValidationStatus.Passed, ValidationResultType.ValidPropertyValue, "ValueMatchesRuleOrContainsAnException", String.Format("Property value '{0}' does match requirements of value rule of property '{1}'.", value, _column.Name))
            Else
                Return New ValueValidationResult(ValidationStatus.Failed, ValidationResultType.InvalidPropertyValue, "ValueDoesNotMatchRule", String.Format("Property value '{0}' does not match requirements of expected value rule of property '{1}'.", value, _column.Name))
            End If
        End If

#End Region
    End Function

    ''' <summary>
    ''' Returns the rows to show for this column. These are rows with disallowed empty values when
    ''' there are any, otherwise rows holding values the validator rejected, and every filtered-in
    ''' row of the table when neither applies. Requirement and inclusion are re-read from the engine
    ''' here rather than taken from the constructor's flags.
    ''' </summary>
    Public Function GetResultRows() As RowViewCollection
        Dim result As RowViewCollection
        Dim columnIndex As ColumnViewIndexBase
        Dim validationIsAvailable As Boolean
        Dim stringValueValidator As StringValuesValidator


        result = New RowViewCollection

        ' Reference columns are never checked, so for them the result is always every filtered-in row.
        If Not _column.IsReferenceColumn Then
            columnIndex = _column.GetIndex(False)

            If _parent.Parent.IsColumnViewRequired(_column) AndAlso _parent.Parent.IncludeExclude.IsColumnViewIncluded(_column) Then
                If _column.ColumnType = ColumnType.String Then
                    stringValueValidator = StringValuesValidator.GetInstance(_column.Table.Key, _column.Key, ValidationTarget.TableOrDefault, _parent.Parent.IncludeExclude)

                    If stringValueValidator.HasValidation Then
                        validationIsAvailable = True

                        ' Disallowed empty values take precedence; failed-value rows are gathered
                        ' only when there are none.
                        If stringValueValidator.HasRowsWithEmptyValue AndAlso Not stringValueValidator.EmptyValuesAreAllowed Then
#Region "Empty values"
                            result = New RowViewCollection(columnIndex.GetEmptyValueFilteredInRows)
#End Region
                        Else
#Region "Failed rows"
                            If stringValueValidator.HasFailedValues Then
                                ' Each rejected string is looked up in the column index, and its
                                ' rows are merged into one collection.
                                For Each failedValue In stringValueValidator.FailedValues
                                    result.Merge(
                                        columnIndex.GetFilteredInRowsForCellValue(
                                            New StringValue(failedValue)
                                        )
                                    )
                                Next
                            End If
#End Region
                        End If
                    End If
                End If

                ' For required, included columns without usable string validation, such as
                ' non-String columns, the rows with empty values are shown.
                If Not validationIsAvailable AndAlso columnIndex.HasEmptyFilteredInValue Then
#Region "Empty values"
                    result = New RowViewCollection(columnIndex.GetEmptyValueFilteredInRows)
#End Region
                End If
            End If
        End If

        ' An empty selection is replaced by all filtered-in rows, so a column with nothing to flag
        ' shows the whole table.
        If result.Count = 0 Then
#Region "Get all rows of table"
            result = New RowViewCollection(_parent.TableView.FilteredInRows)
#End Region
        End If

        Return result
    End Function

    ''' <summary>
    ''' Replaces the column reference only; the status and flags computed in the constructor are
    ''' kept.
    ''' </summary>
    Friend Sub SetColumn(item As ColumnView)
        _column = item
    End Sub

#Region "Disposed"

    ''' <summary>
    ''' Clears references so a released result no longer holds the column, its owner or the
    ''' validator. The guard makes repeated calls do nothing.
    ''' </summary>
    Friend Sub SetDisposed()
        If Not _disposed Then
            _disposed = True
            _parent = Nothing
            _column = Nothing
            _stringValueValidator = Nothing
        End If
    End Sub

#End Region

End Class
