Imports Belritro.Simplebim.Developer.Core.DataCube

''' <summary>
''' Class TableViewValidationResult
''' </summary>
''' <remarks>Validation results for <see cref="DataModelView.TableView">TableView</see></remarks>
Public Class TableViewValidationResult
  Inherits ValidationResultBase

  Private _parent As ModelViewValidationEngine
  Private _tableView As DataModelView.TableView
  Private _columnResults As System.Collections.Generic.Dictionary(Of Int32, TableViewColumnValidationResult)
  Private _hasRequiredColumns As Boolean
  Private _disposed As Boolean

  ''' <summary>
  ''' Judges a table view: each in-scope column gets a stored result; the table fails when one
  ''' of its columns fails.
  ''' </summary>
  Friend Sub New(parent As ModelViewValidationEngine, tableView As DataModelView.TableView, validate As Boolean)
    _parent = parent
    _tableView = tableView
    _columnResults = New System.Collections.Generic.Dictionary(Of Int32, TableViewColumnValidationResult)
    If Not validate Then
      SetStatus(ValidationStatus.NotValidated)
      Return
    End If
    Dim failed As New List(Of String)
    Dim warnings As New List(Of String)
    For Each column As DataModelView.ColumnView In tableView.InScopeColumns
      Dim columnResult As New TableViewColumnValidationResult(Me, column, True)
      _columnResults.Add(column.Key.Value, columnResult)
      If columnResult.IsRequiredColumn Then _hasRequiredColumns = True
      If columnResult.Status = ValidationStatus.Failed Then failed.Add(column.Name)
      If columnResult.Status = ValidationStatus.Warning Then warnings.Add(column.Name)
    Next
    If failed.Count > 0 Then
      SetStatus(ValidationStatus.Failed)
      SetValidationMessage(GetValidationFailed(tableView.Name, failed, warnings))
    ElseIf warnings.Count > 0 Then
      SetStatus(ValidationStatus.Warning)
      SetValidationMessage(GetValidationWarning(tableView.Name, warnings))
    Else
      SetStatus(ValidationStatus.Passed)
    End If
  End Sub

  ''' <summary>
  ''' Gets the Parent (<see cref="ModelViewValidationEngine">ModelViewValidationEngine</see>) on which the result was produced
  ''' </summary>
  Friend ReadOnly Property Parent As ModelViewValidationEngine
    Get
      Return _parent
    End Get
  End Property

  ''' <summary>
  ''' Gets the <see cref="DataModelView.TableView">TableView's</see> validation results were produced
  ''' </summary>
  Friend ReadOnly Property TableView As DataModelView.TableView
    Get
      Return _tableView
    End Get
  End Property

#Region " Required columns "

  ''' <summary>
  ''' Gets if the validated <see cref="TableView">TableView</see> has required <see cref="DataModelView.ColumnView">ColumnViev</see>
  ''' </summary>
  Friend ReadOnly Property HasRequiredColumns As Boolean
    Get
      Return _hasRequiredColumns
    End Get
  End Property

#End Region

  ''' <summary>
  ''' Gets the <see cref="TableViewColumnValidationResult">TableViewColumnValidationResult</see> for
  ''' a given <see cref="DataModelView.ColumnView">ColumnView</see> of the current 
  ''' <see cref="DataModelView.TableView">DataModelView.TableView</see> 
  ''' </summary>
  ''' <param name="item">The ColumnView to get the ValidationResult for</param>
  ''' <returns>The desired <see cref="TableViewColumnValidationResult">TableViewColumnValidationResult</see></returns>
  Friend Function GetColumnViewValidationResult(item As DataModelView.ColumnView) As TableViewColumnValidationResult

    Dim result As TableViewColumnValidationResult = Nothing

    ' Cached results are keyed by the column view's Key value, so a recreated ColumnView with
    ' the same key finds its earlier result.
    If _columnResults.TryGetValue(item.Key.Value, result) Then

      ' A cached result may still point at a disposed ColumnView; it is rebound to the live one
      ' before being returned.
      If result.Column.IsDisposed Then result.SetColumn(item)

      ' Retrieve the requested validation result
      Return result
    Else

      ' Column view ValidationResult doesn't exist, creating a new one
      Return New TableViewColumnValidationResult(Me, item, False)

    End If

  End Function

  ''' <summary>
  ''' Lists at most ten failed property names, then a count of the rest, e.g. 13 failed gives ten
  ''' names and then 3 others. Warnings follow after a blank line, capped separately.
  ''' </summary>
  Private Function GetValidationFailed(tableName As String, failedColumns As List(Of String), warningColumns As List(Of String)) As String

    Dim result As String = String.Format(My.Resources.PropertiesOfObjectClassXFailed, tableName)
    Dim i As Int32 = 0

    For Each item As String In failedColumns
      ' i counts names already added, so on the eleventh item Count - i is the number left
      ' unlisted.
      If i = 10 Then
        result &= String.Format(My.Resources.X0AndX1Others, Environment.NewLine, failedColumns.Count - i)
        Exit For
      Else
        result &= String.Format("{0}{1}", Environment.NewLine, item.Trim)
        i += 1
      End If
    Next

    ' The warning section and its header are added only when there is at least one warning.
    If warningColumns.Count > 0 Then

      result &= Environment.NewLine & Environment.NewLine

      result &= Me.GetValidationWarning(tableName, warningColumns)

    End If

    Return result

  End Function

  Private Function GetValidationWarning(tableName As String, warningColumns As List(Of String)) As String

    ' VB initialises i to 0.
    Dim i As Integer
    Dim result As String = String.Format(My.Resources.PropertiesOfXHaveWarnings, tableName)

    For Each item As String In warningColumns

      If i = 10 Then

        result &= String.Format(My.Resources.X0AndX1Others, Environment.NewLine, warningColumns.Count - i)

        Exit For

      Else

        result &= String.Format("{0}{1}", Environment.NewLine, item.Trim)

        i += 1

      End If

    Next

    Return result

  End Function

  Friend Sub SetDisposed()

    ' Repeat calls return here; without this guard a second call would loop over a
    ' _columnResults already set to Nothing.
    If _disposed Then Return

    _disposed = True
    _parent = Nothing
    _tableView = Nothing

    For Each item As KeyValuePair(Of Int32, TableViewColumnValidationResult) In _columnResults

      item.Value.SetDisposed()

    Next

    ' After this, GetColumnViewValidationResult must not be called.
    _columnResults = Nothing

  End Sub

End Class
