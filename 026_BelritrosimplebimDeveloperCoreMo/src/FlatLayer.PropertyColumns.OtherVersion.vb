' Builds flat-layer property columns from source property rows. AddPropertyColumn reads the typed
' value cell of one source row and picks a column type and aggregation from the kind of value. For
' doubles it also uses the cell's type name. It then derives a semantic identity, creates and
' classifies the column the first time that identity appears on the target table, and copies the
' value into the target row. AddReferencedQuantities walks a list of referenced quantity rows,
' takes a unit type from the entity identity each quantity's table carries, and hands each
' measured value to AddFlatQuantityMeasureValue. Only AddPropertyColumn reads the shared
' _unitsByType map, which sets unit overrides on the measure columns it creates.
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Layers
Imports Belritro.simplebim.Developer.Core.Libraries.IFC2x3
Imports Belritro.simplebim.Developer.Core.Units
Imports Belritro.simplebim.Developer.Core.Progress

' Members of FlatLayer that nothing calls (no step of Process reaches them), built on names defined nowhere: kept out of the build (README).

Partial Public NotInheritable Class FlatLayer

    ''' <summary>
    ''' Add columns to layer according to property settings
    ''' </summary>
    Private Sub AddPropertyColumn(targetTable As Table, targetRow As Row, sourceRow As Row, _
                          propertySetName As String, propertyName As String, ByVal isTypeProperty As Boolean, _
                          targetModel As DataCube.DataModel.Model)

        ' These locals are filled step by step below; actActualUnitType is set only on the double
        ' branches that give a measure column.
        Dim ActualAggregationType As AggregationType
        Dim ActualColumn As ColumnBase
        Dim AddForeignAttribute As Boolean
        Dim Identity As SemanticIdentity
        Dim actMeasureValue As CellValues.MeasureValue
        Dim actActualUnitType As Core.Units.UnitType
        Dim actTypeName As String
        Dim actCellValueBase As CellValueBase
        Dim ActualColumnType As ColumnType

        AddForeignAttribute = False
        ' The value always comes from one fixed column of the source table, and the same cell is
        ' read again below for its value.
        Dim attTypeCol As ColumnBase = sourceRow.Table.Columns(EncodedStrings.GetString(23180))
        Dim actCell As Cell = sourceRow.Cells.Item(attTypeCol.Key)
        ' A source cell without a value ends the method before any column is made, so an empty
        ' property never adds a column to the target table.
        If Not actCell.Status = CellStatus.HasValue Then Return
        actTypeName = actCell.TypeName

        actCellValueBase = sourceRow.Cells.Item(attTypeCol.Key).Value

        ' These are the start values. A value kind outside the five tested below leaves them
        ' unchanged, and the creation test further down then declines to add a column.
        ActualColumnType = ColumnType.Unknown
        ActualAggregationType = AggregationType.None
        If TypeOf actCellValueBase Is CellValues.StringValue Then
            ActualColumnType = ColumnType.String
            ActualAggregationType = AggregationType.first

        ElseIf TypeOf actCellValueBase Is CellValues.DoubleValue Then
            ' The upper-cased type name of a double cell picks its column. Most listed names give
            ' a measure column with a unit type, and some unit types are reached by two names
            ' (Length and LinearVelocity each twice). A few names give a plain Double column.
            Select Case actCell.TypeName.ToUpper
                Case EncodedStrings.GetString(23268).ToUpper
                    ActualColumnType = ColumnType.MeasureValue
                    actActualUnitType = UnitType.Length
                Case EncodedStrings.GetString(23304).ToUpper
                    ActualColumnType = ColumnType.MeasureValue
                    actActualUnitType = UnitType.Area
                Case EncodedStrings.GetString(23336).ToUpper
                    ActualColumnType = ColumnType.MeasureValue
                    actActualUnitType = UnitType.Volume
                Case EncodedStrings.GetString(23372).ToUpper
                    ActualColumnType = ColumnType.MeasureValue
                    actActualUnitType = UnitType.Temperature
                Case EncodedStrings.GetString(23436).ToUpper
                    ActualColumnType = ColumnType.MeasureValue
                    actActualUnitType = UnitType.Force
                Case EncodedStrings.GetString(23496).ToUpper
                    ActualColumnType = ColumnType.MeasureValue
                    actActualUnitType = UnitType.Pressure
                Case EncodedStrings.GetString(23568).ToUpper
                    ActualColumnType = ColumnType.MeasureValue
                    actActualUnitType = UnitType.Length
                Case EncodedStrings.GetString(23620).ToUpper
                    ActualColumnType = ColumnType.MeasureValue
                    actActualUnitType = UnitType.LinearVelocity
                Case EncodedStrings.GetString(23664).ToUpper
                    ActualColumnType = ColumnType.MeasureValue
                    actActualUnitType = UnitType.LinearVelocity
                Case EncodedStrings.GetString(23724).ToUpper
                    ActualColumnType = ColumnType.MeasureValue
                    actActualUnitType = UnitType.Angle
                Case EncodedStrings.GetString(23758).ToUpper
                    ActualColumnType = ColumnType.MeasureValue
                    actActualUnitType = UnitType.Frequency
                Case EncodedStrings.GetString(23798).ToUpper
                    ActualColumnType = ColumnType.MeasureValue
                    actActualUnitType = UnitType.TemperatureGradient
                Case EncodedStrings.GetString(23830).ToUpper
                    ActualColumnType = ColumnType.MeasureValue
                    actActualUnitType = UnitType.Power
                Case EncodedStrings.GetString(23862).ToUpper
                    ActualColumnType = ColumnType.Double
                Case EncodedStrings.GetString(23912).ToUpper
                    ActualColumnType = ColumnType.Double
                Case EncodedStrings.GetString(23946).ToUpper
                    ActualColumnType = ColumnType.MeasureValue
                    actActualUnitType = UnitType.Mass
                Case EncodedStrings.GetString(23980).ToUpper
                    ActualColumnType = ColumnType.Double
                Case EncodedStrings.GetString(23998)
                    ActualColumnType = ColumnType.Double
                ' A type name that matches no case still gets a Double column, but it is flagged
                ' so that the identity is built as a foreign attribute instead of a per-table
                ' property.
                Case Else
                    ActualColumnType = ColumnType.Double
                    AddForeignAttribute = True
            End Select
            ' Every double branch, measure or plain, ends with the same aggregation, as the other
            ' value kinds do.
            ActualAggregationType = AggregationType.first
        ElseIf TypeOf actCellValueBase Is CellValues.IntegerValue Then
            ActualColumnType = ColumnType.Integer
            ActualAggregationType = AggregationType.first
        ElseIf TypeOf actCellValueBase Is CellValues.BooleanValue Then
            ActualColumnType = ColumnType.Boolean
            ActualAggregationType = AggregationType.first
        ElseIf TypeOf actCellValueBase Is CellValues.LogicalValue Then
            ActualColumnType = ColumnType.Logical
            ActualAggregationType = AggregationType.first
        End If

        ' The identity follows the branch. A foreign attribute is keyed on the set and property
        ' names joined together and does not use the table name. A type property takes its
        ' identity from bu, and any other property uses the flat single-value identity built from
        ' the table, the names and the derived column type.
        If AddForeignAttribute Then
            Identity = Identities.GetFlatForeignAttributeIdentity(propertySetName & propertyName,
                                               propertyName,
                                               propertyName & EncodedStrings.GetString(24030) & propertySetName,
                                               targetModel)
        ElseIf isTypeProperty Then
            Identity = bu(targetTable.Name, propertySetName, propertyName, actTypeName, ActualColumnType.ToString, targetModel)
        Else
            Identity = Identities.GetFlatPropertySingleValueIdentity(targetTable.Name, propertySetName, propertyName, actTypeName, ActualColumnType.ToString, targetModel)
        End If

        ' A column is created only when its key is new to the table and neither the column type
        ' nor the aggregation equals zero. The And operators evaluate all three tests every time.
        If Not (targetTable.Columns.Contains(Identity.Key)) And Not ActualColumnType = 0 And Not ActualAggregationType = 0 Then
            ' A measure column is added with its unit type rather than a column type.
            If ActualColumnType = ColumnType.MeasureValue Then
                'add measure column
                ActualColumn = targetTable.Columns.Add(Identity, actActualUnitType, ActualAggregationType)
                'define default unit
                Dim ActualUnit As UnitDefinitionBase = Nothing
                ' An override is set only when _unitsByType holds a unit for this unit type and
                ' that unit is not the same instance the model already uses for the type. If the
                ' map gives the model's own unit, or has no entry, the column keeps the model's
                ' unit.
                If _unitsByType.TryGetValue(actActualUnitType, ActualUnit) Then
                    If Not targetTable.Model.Units.GetUnit(ActualUnit.UnitType) Is ActualUnit Then
                        CType(ActualColumn, MeasureValueColumn).SetUnitOverride(ActualUnit)
                    End If
                End If
            Else
                'add other column type
                ActualColumn = targetTable.Columns.Add(Identity, ActualColumnType, ActualAggregationType)
            End If
            'process column
            Classify(ActualColumn)
        End If

        'only add if column exists
        ActualColumn = targetTable.Columns.Item(Identity.Key)
        ' The column is looked up again by key, so a column made for an earlier row is filled too.
        ' When no column was made (for example, an undecided type), the lookup gives Nothing and
        ' the method stops here.
        If ActualColumn Is Nothing Then Return
        ' Measure cells need a MeasureValue. An existing one is reused and a DoubleValue is
        ' wrapped. Unlike other columns, this cell is added whether or not the target cell already
        ' has a value.
        If ActualColumn.ColumnType = ColumnType.MeasureValue Then
            'transfer cell
            actMeasureValue = Nothing
            If TypeOf actCellValueBase Is CellValues.MeasureValue Then
                actMeasureValue = CType(actCellValueBase, CellValues.MeasureValue)
            ElseIf TypeOf actCellValueBase Is CellValues.DoubleValue Then
                actMeasureValue = New CellValues.MeasureValue(CType(actCellValueBase, CellValues.DoubleValue).Value)
            ElseIf ActualColumnType = ColumnType.Double Then
                actMeasureValue = New CellValues.MeasureValue(CType(actCellValueBase, CellValues.DoubleValue).Value)
            ElseIf ActualColumnType = ColumnType.Integer Then
                actMeasureValue = New CellValues.MeasureValue(CType(actCellValueBase, CellValues.IntegerValue).Value)
            End If
            ' When no branch produced a measure value, a warning names the type, set, property and
            ' table, and the row is left without a cell.
            If actMeasureValue Is Nothing Then
                Application.ReportWarning(String.Format(EncodedStrings.GetString(24042), ActualColumnType, propertySetName, propertyName, targetTable.Name))
                Return
            End If
            'add cell
            targetRow.Cells.Add(ActualColumn.Key, actMeasureValue)
        ElseIf Not targetRow.Cells.Item(ActualColumn.Key).Status = CellStatus.HasValue Then
            ' Other columns take a value only while the target cell has none, so the first value
            ' written for a row stays. An existing column whose type differs from the one derived
            ' from this value yields a warning instead of a write.
            If Not ActualColumn.ColumnType = ActualColumnType Then
                Application.ReportWarning(String.Format(EncodedStrings.GetString(24190), ActualColumnType.ToString, ActualColumn.ColumnType, propertySetName, propertyName, targetTable.Name))
            Else
                'replace value in cell
                targetRow.Cells.Add(ActualColumn.Key, actCellValueBase)
            End If

        End If
    End Sub

    ''' <summary>
    ''' adds properties
    ''' </summary>
    Private Sub AddReferencedQuantities(targetTable As Table, targetRow As Row, sourceTable As Table, sourceRow As Row, propertySetName As String, isTypeProperty As Boolean, _
                   targetModel As DataCube.DataModel.Model)

        Dim actTypeName As String
        Dim refValues As CellValues.ReferenceValueList
        Dim actRow As Row
        Dim actMeasureValue As CellValues.MeasureValue
        Dim actUnitType As UnitType

        actMeasureValue = Nothing
        ' The quantity references sit in one fixed column. When a source table has no such column,
        ' the method returns at once and adds nothing.
        Dim refColumn As ColumnBase = sourceTable.Columns(EncodedStrings.GetString(24318))
        If refColumn Is Nothing Then Return
        ' Each reference in the list is resolved through the model helper, and references that
        ' resolve to no row are skipped.
        refValues = CType(sourceRow.Cells.Item(refColumn.Key).Value, CellValues.ReferenceValueList)
        For Each refValue As CellValues.ReferenceValue In refValues
            actRow = targetModel.Helper.GetRow(refValue)
            If actRow Is Nothing Then Continue For
            ' The type name passed on comes from a string value of the quantity row, or from a
            ' fixed fallback when that value is absent.
            Dim actStringValue As CellValues.StringValue = actRow.Helper.GetStringValue(EncodedStrings.GetString(24394))
            If actStringValue Is Nothing Then
                actTypeName = EncodedStrings.GetString(24460)
            Else
                actTypeName = actStringValue.Value
            End If
            'determine unit type
            actUnitType = UnitType.Unknown
            ' The kind of quantity is chosen by the first of six entity identities the quantity
            ' row's table carries, tested in order. Each branch reads one measure value and sets
            ' the unit type only when that value exists.
            If actRow.Table.Identities.Contains(Identities.GetEntityIdentityKey(EncodedStrings.GetString(24474))) Then
                actMeasureValue = actRow.Helper.GetMeasureValue(EncodedStrings.GetString(24508))
                If actMeasureValue IsNot Nothing Then actUnitType = UnitType.Area
            ElseIf actRow.Table.Identities.Contains(Identities.GetEntityIdentityKey(EncodedStrings.GetString(24576))) Then
                actMeasureValue = actRow.Helper.GetMeasureValue(EncodedStrings.GetString(24612))
                If actMeasureValue IsNot Nothing Then actUnitType = UnitType.Mass
            ElseIf actRow.Table.Identities.Contains(Identities.GetEntityIdentityKey(EncodedStrings.GetString(24684))) Then
                actMeasureValue = actRow.Helper.GetMeasureValue(EncodedStrings.GetString(24722))
                If actMeasureValue IsNot Nothing Then actUnitType = UnitType.Length
            ElseIf actRow.Table.Identities.Contains(Identities.GetEntityIdentityKey(EncodedStrings.GetString(24798))) Then
                actMeasureValue = actRow.Helper.GetMeasureValue(EncodedStrings.GetString(24836))
                If actMeasureValue IsNot Nothing Then actUnitType = UnitType.Volume
            ElseIf actRow.Table.Identities.Contains(Identities.GetEntityIdentityKey(EncodedStrings.GetString(24912))) Then
                actMeasureValue = actRow.Helper.GetMeasureValue(EncodedStrings.GetString(24950))
                If actMeasureValue IsNot Nothing Then actUnitType = UnitType.Power
            ElseIf actRow.Table.Identities.Contains(Identities.GetEntityIdentityKey(EncodedStrings.GetString(25026))) Then
                actMeasureValue = actRow.Helper.GetMeasureValue(EncodedStrings.GetString(25060))
                If actMeasureValue IsNot Nothing Then actUnitType = UnitType.TemperatureGradient
            End If
            ' A row whose table carries none of the identities, or whose measure is missing, stays
            ' Unknown and is skipped. This also keeps a measure value left over from an earlier
            ' reference from being passed on.
            If Not actUnitType = UnitType.Unknown Then
                ' The unit type goes in twice, once as text for the identity and once as the enum
                ' for the measure column.
                AddFlatQuantityMeasureValue(targetTable, targetRow, propertySetName, actTypeName, actUnitType.ToString, actMeasureValue, actUnitType, isTypeProperty, targetModel)
            End If
        Next
    End Sub

End Class
