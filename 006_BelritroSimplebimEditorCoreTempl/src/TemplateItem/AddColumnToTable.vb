' Describes a template step that adds a column to a table, keeping every setting as the raw string
' read from the template. The Resolved properties turn those strings into data-model enums and
' unit definitions on each read. IsValid uses them to decide whether the step can be applied.
' Nothing is cached, so changing a string property changes every resolved value that depends on
' it.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace TemplateItem
Public Class AddColumnToTable
  Inherits ModelSchemaItemBase
  Public Property TableKeyOrName As String
  Public Property ColumnKeyOrName As String
  Public Property ColumnType As String
  ''' <summary>
  ''' Parsing goes through TemplateEngine.ParseColumnType, and IsValid rejects an Unknown result.
  ''' </summary>
  Public ReadOnly Property ColumnTypeResolved As Columns.ColumnType
    Get
      Return TemplateEngine.ParseColumnType(Me.ColumnType)
    End Get
  End Property
  Public Property ColumnAggregationType As String
  ''' <summary>
  ''' Only the text "list" gives List, in any case and with surrounding spaces allowed. Empty,
  ''' Nothing or any other text such as "sum" falls back to Single.
  ''' </summary>
  Public ReadOnly Property ColumnAggregationTypeResolved As Developer.Core.DataCube.AggregationType
    Get
      Dim result As Developer.Core.DataCube.AggregationType
      If Not String.IsNullOrEmpty(Me.ColumnAggregationType) Then
        If Me.ColumnAggregationType.ToLower.Trim = "list" Then
          result = Developer.Core.DataCube.AggregationType.List
        Else
          result = Developer.Core.DataCube.AggregationType.Single
        End If
      Else
        result = Developer.Core.DataCube.AggregationType.Single
      End If

      Return result
    End Get
  End Property
  Public Property ColumnUnitType As String
  ''' <summary>
  ''' IsValid checks this against Unknown only for MeasureValue columns.
  ''' </summary>
  Public ReadOnly Property ColumnUnitTypeResolved As Developer.Core.Units.UnitType
    Get
      Return TemplateEngine.GetUnitTypeFromString(Me.ColumnUnitType)
    End Get
  End Property
  Public Property ColumnUnitSymbol As String
  ''' <summary>
  ''' Returns Nothing unless both type and symbol are non-blank. Other and Monetary build a
  ''' unit from the symbol, and other types look the symbol up. A found unit whose UnitType differs
  ''' from the declared type is also rejected.
  ''' </summary>
  Public ReadOnly Property ColumnUnitResolved As Developer.Core.Units.UnitDefinitionBase
    Get
      Dim result As Developer.Core.Units.UnitDefinitionBase
      If String.IsNullOrWhiteSpace(Me.ColumnUnitType) OrElse String.IsNullOrWhiteSpace(Me.ColumnUnitSymbol) Then
        result = Nothing
      Else
        Dim unit As Developer.Core.Units.UnitDefinitionBase
        ' Each reference to ColumnUnitTypeResolved parses the string again through TemplateEngine.
        If Me.ColumnUnitTypeResolved = Developer.Core.Units.UnitType.Other Then
          unit = New Developer.Core.Units.OtherUnit(Me.ColumnUnitSymbol)
        ElseIf Me.ColumnUnitTypeResolved = Developer.Core.Units.UnitType.Monetary Then
          unit = New Developer.Core.Units.MonetaryUnit(Me.ColumnUnitSymbol)
        Else
          unit = Developer.Core.Application.UnitUtility.GetUnitDefinition(Me.ColumnUnitSymbol)
        End If

        If unit Is Nothing Then
          result = Nothing
        ElseIf unit.UnitType = Me.ColumnUnitTypeResolved Then
          result = unit
        Else
          result = Nothing
        End If
      End If

      Return result
    End Get
  End Property
  ''' <summary>
  ''' Checks run in order: table name, then column name, then column type. A MeasureValue column
  ''' also needs a known unit type. The unit symbol is never checked here, so a step can be valid
  ''' while ColumnUnitResolved is Nothing.
  ''' </summary>
  Public Overrides ReadOnly Property IsValid As Boolean
    Get
      If String.IsNullOrEmpty(Me.TableKeyOrName) = True Then
        Return False
      ElseIf String.IsNullOrEmpty(Me.ColumnKeyOrName) Then
        Return False
      End If

      Select Case Me.ColumnTypeResolved
        Case Columns.ColumnType.Unknown
          Return False
        Case Columns.ColumnType.MeasureValue
          If Me.ColumnUnitTypeResolved = Developer.Core.Units.UnitType.Unknown Then
            Return False
          Else
            Return True
          End If
        Case Else
          Return True
      End Select
    End Get
  End Property

  Public Sub New(tableKeyOrName As String, columnKeyOrName As String, columnType As String, columnAggregationType As String, columnUnitSymbol As String)
    Me.New(tableKeyOrName, columnKeyOrName, columnType, columnAggregationType, columnType, columnUnitSymbol)
  End Sub

  ''' <summary>
  ''' Stores the strings unchanged. No parsing or validation happens until the resolved properties
  ''' or IsValid are read.
  ''' </summary>
  Public Sub New(tableKeyOrName As String, columnKeyOrName As String, columnType As String, columnAggregationType As String, columnUnitType As String, columnUnitSymbol As String)
    Me.TableKeyOrName = tableKeyOrName
    Me.ColumnKeyOrName = columnKeyOrName
    Me.ColumnType = columnType
    Me.ColumnAggregationType = columnAggregationType
    Me.ColumnUnitType = columnUnitType
    Me.ColumnUnitSymbol = columnUnitSymbol
  End Sub
End Class
End Namespace
