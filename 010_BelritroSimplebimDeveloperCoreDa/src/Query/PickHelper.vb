' Builds the data sections shown for a pick selection of rows: a per-table row count, the
' non-measure values the selected rows share, and the measure values they share or sum. The two
' value-section builders walk the filtered-in columns of the first row's table. For each column
' they ask TryGetValue whether the selected rows agree on it, and only agreeing columns become
' items. GetText then turns the agreed status or value into display text plus a unit symbol,
' converting measures to the model's user unit. No state is kept between calls, so the shared
' functions can be called in any order.
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Units

Namespace Query
  ''' <summary>
  ''' Helper class to create data sections for pick operations.
  ''' </summary>
  Public Class PickHelper
    ''' <summary>
    ''' The private constructor blocks instantiation, since every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns a section containing Object Class count.
    ''' </summary>
    Public Shared Function GetObjectClassSection(rows As RowViewCollection) As PickDataSectionSingle
      Dim section As PickDataSectionSingle
      ' The table name maps to the number of selected rows in that table, and the SortedDictionary
      ' keeps the output ordered by name.
      Dim objectClassCount As SortedDictionary(Of String, Integer)
      Dim objectClass As String
      section = New PickDataSectionSingle(".", "Object Class", True)
      objectClassCount = New SortedDictionary(Of String, Integer)()
      For Each row As DataModelView.RowView In rows
        ' The row's table name serves as its class. For example, rows from tables Wall, Wall and
        ' Door give the items Door = 1 and Wall = 2, in that key order.
        objectClass = row.Table.Name
        If objectClassCount.ContainsKey(objectClass) Then
          objectClassCount(objectClass) += 1
        Else
          objectClassCount.Add(objectClass, 1)
        End If
      Next

      For Each c As KeyValuePair(Of String, Integer) In objectClassCount
        section.Items.Add(c.Key, c.Value.ToString())
      Next
      Return section

    End Function


    ''' <summary>
    ''' Returns a section containing identifiaction information.
    ''' </summary>
    Public Shared Function GetIdentificationSection(row As RowView, includeEmptyProperties As Boolean) As PickDataSectionSingle
      ' Wrapping one row in a collection lets it share the multi-row path; a single row always
      ' agrees with itself, so only the status filter in TryGetValue can drop a column.
      Return GetIdentificationSection(New RowViewCollection(row), includeEmptyProperties)
    End Function

    ''' <summary>
    ''' Returns a section containing identifiaction information.
    ''' </summary>
    Public Shared Function GetIdentificationSection(rows As RowViewCollection, includeEmptyProperties As Boolean) As PickDataSectionSingle
      Dim section As PickDataSectionSingle
      Dim value As CellValueBase = Nothing
      section = New PickDataSectionSingle(".", "Common Information", False)
      ' An empty collection yields a section with no items. Columns come from the first row's
      ' table only, so a column that exists only in later rows' tables never appears.
      If rows.Count > 0 Then
        Dim table As TableView = rows.First.Table
        Dim status As CellStatus

        Dim name As String
        Dim textTuple As Tuple(Of String, String)

        For Each col As ColumnView In table.FilteredInColumns
          If col.ColumnType <> ColumnType.MeasureValue Then
            ' Measure columns are left to GetMeasureValuesSection. Passing False here means
            ' numeric values must be equal across rows instead of being summed.
            If TryGetValue(rows, col.DefaultIdentity, includeEmptyProperties, False, status, value) Then
              name = GetColumnName(col)
              textTuple = GetText(col, status, value)
              ' Only the text part of the tuple is kept, and the unit symbol is dropped for this
              ' section.
              section.Items.Add(name, textTuple.Item1)
            End If
          End If
        Next

      End If
      Return section
    End Function

    ''' <summary>
    ''' Returns a section containing common measure values.
    ''' </summary>
    Public Shared Function GetMeasureValuesSection(row As RowView, includeEmptyProperties As Boolean) As PickDataSectionTuple
      Return GetMeasureValuesSection(New RowViewCollection(row), includeEmptyProperties)
    End Function

    ''' <summary>
    ''' Returns a section containing common measure values.
    ''' </summary>
    Public Shared Function GetMeasureValuesSection(rows As RowViewCollection, includeEmptyProperties As Boolean) As PickDataSectionTuple
      Dim section As PickDataSectionTuple
      Dim value As CellValueBase = Nothing
      section = New PickDataSectionTuple(".", "Common Measures")
      If rows.Count > 0 Then
        Dim table As TableView = rows.First.Table

        Dim status As CellStatus
        Dim name As String
        Dim textTuple As Tuple(Of String, String)
        For Each column As ColumnView In table.FilteredInColumns
          If column.ColumnType = ColumnType.MeasureValue Then
            ' Passing True sums numeric measure values across the rows. For example, three rows
            ' holding 2, 3 and 5 in the same unit give 10.
            If TryGetValue(rows, column.DefaultIdentity, includeEmptyProperties, True, status, value) Then
              name = GetColumnName(column)
              textTuple = GetText(column, status, value)
              ' Both the text and the unit symbol are kept as the item value.
              section.Items.Add(name, textTuple)
            End If
          End If
        Next
      End If
      Return section
    End Function

    ''' <summary>
    ''' Tries to get value or status.
    ''' The rows must share the column, the status and the value; values of numeric columns are summed when includeNumericColumns is set.
    ''' Returns false if the rows have no common column, status or value.
    ''' </summary>
    Private Shared Function TryGetValue(rows As RowViewCollection, identity As IdentityBase, includeEmptyProperties As Boolean, includeNumericColumns As Boolean, ByRef resultStatus As CellStatus, ByRef result As CellValueBase) As Boolean
      ' The variable table holds the table of the previous row. The column is looked up again by
      ' identity whenever the table changes, because each table has its own column and cell keys.
      Dim table As TableView = Nothing
      Dim column As ColumnView = Nothing
      Dim firstColumn As ColumnView = Nothing
      Dim cellValue As CellValueBase = Nothing
      Dim status As CellStatus = CellStatus.Unknown
      Dim sum As Double
      Dim currentCell As Cell

      For Each row As RowView In rows
        If table Is Nothing Then
          table = row.Table
          If Not table.FilteredInColumns.TryGetColumn(identity, column) Then
            Return False
          End If
          If column.IsReferenceColumn Then
            Return False
          End If
          ' Only columns with Single aggregation qualify. Later tables must match firstColumn's
          ' aggregation, so their columns are Single too.
          If column.AggregationType = AggregationType.Single Then
            firstColumn = column
          Else
            Return False
          End If
        ElseIf Not row.Table = table Then
          table = row.Table
          column = Nothing
          If Not table.FilteredInColumns.TryGetColumn(identity, column) Then
            Return False
          End If
          If column.IsReferenceColumn Then
            Return False
          End If
          ' A column from another table must have the same type as the first table's column, or
          ' the rows are not comparable.
          If firstColumn.ColumnType <> column.ColumnType Then
            Return False
          End If
          If firstColumn.AggregationType <> column.AggregationType Then
            Return False
          End If
          ' Measure columns must share the first column's unit, so that sums and equality checks
          ' compare like with like.
          If TypeOf column.ModelColumn Is MeasureValueColumnBase Then
            Dim columnBase As MeasureValueColumnBase = CType(column.ModelColumn, MeasureValueColumnBase)
            Dim firstColumnBase As MeasureValueColumnBase = CType(firstColumn.ModelColumn, MeasureValueColumnBase)
            If Not columnBase.Unit = firstColumnBase.Unit Then
              Return False
            End If
          End If
        End If

        currentCell = row.Cells(column.Key)

        ' Unknown marks that no row has been read yet. The first row fixes the status that every
        ' later row must match.
        If status = CellStatus.Unknown Then
          status = currentCell.Status
          ' With includeEmptyProperties False, the column is dropped when the first row's status
          ' is not Available.
          If includeEmptyProperties OrElse status = CellStatus.Available Then
            If status = CellStatus.Available Then
              cellValue = currentCell.Value
              If includeNumericColumns AndAlso column.IsNumericColumn Then
                ' A value with no Double form contributes nothing to the sum, but the row still
                ' counts as agreeing.
                If currentCell.Value.ToDouble().HasValue Then
                  sum = currentCell.Value.ToDouble().Value
                End If
              End If
            End If
          Else
            Return False
          End If
        ElseIf currentCell.Status = status Then
          ' Rows whose matching status is not Available need no value check.
          If status = CellStatus.Available Then
            If includeNumericColumns AndAlso column.IsNumericColumn Then
              If currentCell.Value.ToDouble().HasValue Then
                sum += currentCell.Value.ToDouble().Value
              End If
            ElseIf Not currentCell.Value = cellValue Then
              Return False
            End If
          End If
        Else
          Return False
        End If
      Next

      resultStatus = status
      ' A summed result is rebuilt in the type of the first row's value. For example, IntegerValue
      ' cells 2, 3 and 5 give IntegerValue(10). CInt rounds a fractional sum to the nearest
      ' integer, and to even on .5.
      If cellValue IsNot Nothing And includeNumericColumns Then
        If TypeOf cellValue Is IntegerValue Then
          result = New IntegerValue(CInt(sum))
        ElseIf TypeOf cellValue Is DoubleValue Then
          result = New DoubleValue(sum)
        ElseIf TypeOf cellValue Is MeasureValue Then
          result = New MeasureValue(sum)
        End If
      Else
        ' Otherwise the result is the first row's value, or Nothing when the shared status is not
        ' Available.
        result = cellValue
      End If
      Return True
    End Function

    ''' <summary>
    ''' Returns the name of the column together with the source key of its identity.
    ''' </summary>
    Private Shared Function GetColumnName(column As ColumnView) As String
      ' The returned string is the item key in both value sections.
      Return String.Format("", column.Name, "", column.DefaultIdentity.SourceKey)
    End Function

    ''' <summary>
    ''' Returns the name without the source key part.
    ''' </summary>
    Private Shared Function RemoveSourceKey(name As String) As String
      Dim result As String
      If name.Contains("") Then
        result = name.Substring(0, name.IndexOf(""))
      Else
        result = name
      End If
      Return result
    End Function

    ''' <summary>
    ''' Creates a tuple from measure value column.
    ''' Item1 is the text
    ''' Item2 is the unit symbol of the column as text (unit symbol may be empty if column is not a measure value column or has no unit).
    ''' </summary>
    Private Shared Function GetText(column As ColumnView, status As CellStatus, value As CellValueBase) As Tuple(Of String, String)
      Dim unit As UnitDefinitionBase = Nothing
      Dim text As String = String.Empty
      ' For a status other than Available, the status name is the text, and measure columns still
      ' report their unit symbol.
      If status <> CellStatus.Available Then
        Dim statusMessagePath As String = status.ToString()
        If TypeOf column.ModelColumn Is MeasureValueColumnBase Then
          Return New Tuple(Of String, String)(statusMessagePath, CType(column.ModelColumn, MeasureValueColumnBase).UnitSymbol)
        Else
          Return New Tuple(Of String, String)(statusMessagePath, String.Empty)
        End If
      Else
        If TypeOf value Is MeasureValue Then
          Dim mv As MeasureValue = CType(value, MeasureValue)
          Dim measureColumn As MeasureValueColumnBase = CType(column.ModelColumn, MeasureValueColumnBase)
          ' A measure column without a unit shows the raw number and an empty unit symbol.
          If measureColumn.Unit Is Nothing Then
            text = mv.Value.ToString()
          Else
            Dim columnUnit As UnitDefinitionBase
            ' An overridden column unit is shown as is. Otherwise the user's preferred unit for
            ' the same unit type is used.
            If measureColumn.HasUnitOverride Then
              columnUnit = measureColumn.Unit
              unit = columnUnit
            Else
              columnUnit = measureColumn.Unit
              unit = measureColumn.Model.UserUnits.GetUserUnitResolved(columnUnit.UnitType)
            End If
            Dim convertedValue As Double
            ' Conversion is skipped when no user unit resolves or when it equals the column unit.
            If unit Is Nothing OrElse columnUnit = unit Then
              convertedValue = mv.Value
            Else
              'Convert value to avoid different values caused by formatting problems.
              convertedValue = Application.UnitUtility.ConvertMeasureValue(mv.Value, columnUnit, unit)
            End If
            ' Rounding follows the target unit, so summed or converted values display at that
            ' unit's precision.
            text = Application.UnitUtility.GetRoundedValue(convertedValue, unit).ToString()
          End If
        Else
          ' Non-measure values use their own ToString.
          text = value.ToString()
        End If

        ' The unit symbol is returned only when a display unit was chosen.
        If unit IsNot Nothing Then
          Return New Tuple(Of String, String)(text, unit.UnitSymbol)
        Else
          Return New Tuple(Of String, String)(text, String.Empty)
        End If
      End If
    End Function

  End Class
End Namespace
