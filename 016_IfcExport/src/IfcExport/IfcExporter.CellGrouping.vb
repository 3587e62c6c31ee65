' Groups the in-scope cells of a table view into shared property sets, writes them out, and
' converts measure values into the model's units. GroupTableCells first buckets columns by a
' cube-type metadata string. For every exported row it then builds one ValueGroup per bucket from
' the row's valued cells, writing each distinct CellSortKey once through WriteCell and caching the
' returned id. Rows whose groups compare equal are collected under one entry, and a second pass
' hands each group, its row references and the id cache to WriteRowsPropertySet. The conversion
' functions send cell values and row-group properties through one Select on unit type to the
' matching unit of _model.
Imports Belritro.simplebim.Developer.Core
Imports Belritro.simplebim.Developer.Core.DataCube.Collections
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.Units
Imports CellSorting
Imports ValueGroups

Namespace IfcExport

    Partial Friend NotInheritable Class IfcExporter

#Region "Private Fields"

        ' Working variables for value export

#End Region

#Region "Internal stepwise subprocess call for DataCube export"

        ''' <summary>
        ''' Works in three steps that must run in this order: map columns to cube types, walk the
        ''' rows to fill rowPropertySets and rowpropertyvalues, then write each collected group. The
        ''' column map is built once and reused for every row, so a column skipped during mapping
        ''' never contributes a cell to any property set.
        ''' </summary>
        Friend Sub GroupTableCells(ByVal co_infoTable As TableView)

            ' - Column type (row object type)
            Dim stringCubeType As String
            ' Set by either of the two exclusion checks in the column loop and reset for each
            ' column, so one excluded column does not exclude the next.
            Dim NoCubeTypeColumnFound As Boolean
            ' A fresh list is created for each newly seen cube type, so no two map entries share
            ' the same list instance.
            Dim emptyList As List(Of ColumnView)

            ' - Identity of the evaluated column
            Dim columnIdentity As IdentityBase = Nothing

            ' - Derived measure types
            Dim measureTypeKey As CellSortKey = Nothing
            ' Filled by WriteCell and cached only when WriteCell returns True.
            Dim measureTypeId As Long

            ' Package information needed by the property sets
            Dim propertySetName, propertyGroupName, materialName As String
            ' Rebuilt for each row and category pair, so items from one row never leak into
            ' another row's group.
            Dim prSetRef As ValueGroup
            Dim smv As List(Of ReferenceValue)
            Dim measureGroup As IdentitySet

            ' Create mapping table for model info mapping (regardless of current state)
            Dim cubeCategoryMap As New Dictionary(Of String, List(Of ColumnView))

            ' - Define the IfcPropertySet map
            Dim rowPropertySets As New ChainedBigDictionary(Of ValueGroup, List(Of ReferenceValue))(1000)
            ' Maps each written CellSortKey to its id. Equal keys from different rows are written
            ' once and then reused by WriteRowsPropertySet.
            Dim rowpropertyvalues As New ChainedBigDictionary(Of CellSortKey, Long)(200)

            ' - Map info table columns
            For Each cinfoc As ColumnView In co_infoTable.InScopeColumns

                NoCubeTypeColumnFound = False

                ' OrElse short-circuits in this order, so columnIdentity.Metadata is read only
                ' after TryGetViewColumnIdentity has succeeded and filled columnIdentity. The key
                ' tested here must also be present for the later Item lookups on this identity.
                If Not HasColumnClassification(cinfoc) OrElse Not TryGetViewColumnIdentity(cinfoc, columnIdentity) OrElse Not columnIdentity.Metadata.Contains(StringLookup.StringTable.GetString(18774)) Then Continue For

                ' Only columns whose metadata entry equals one specific string go on to be mapped.
                If columnIdentity.Metadata.Item(StringLookup.StringTable.GetString(18790)).Value <> StringLookup.StringTable.GetString(18806) Then Continue For

                ' The presence of this metadata key alone excludes the column, whatever its value.
                If columnIdentity.Metadata.Contains(StringLookup.StringTable.GetString(18832)) Then Continue For

                ' 2a) Cube type
                stringCubeType = columnIdentity.Metadata.Item(StringLookup.StringTable.GetString(18860)).Value

                ' -- Exclude exceptions
                If stringCubeType.ToLower.Contains(StringLookup.StringTable.GetString(18886)) Then NoCubeTypeColumnFound = True

                ' -- Exclude cube type columns with set item mapping
                If stringCubeType.ToLower.Contains(StringLookup.StringTable.GetString(18916)) Then NoCubeTypeColumnFound = True

                ' 2b) Add columns with defined mapping, or create column keys for the remaining columns.
                If NoCubeTypeColumnFound Then
                    ' Excluded columns are not added to cubeCategoryMap, so no row ever reads
                    ' their cells.
                    Continue For

                ElseIf cubeCategoryMap.ContainsKey(stringCubeType) Then
                    ' - Column type is defined - Add column
                    cubeCategoryMap(stringCubeType).Add(cinfoc)
                Else
                    ' - Column type has not occured before - Add reference and column
                    emptyList = New List(Of ColumnView)
                    ' The new list holds this column from the start. For example, if columns A and
                    ' B both carry cube type X, A creates {X: [A]} and B is appended to give {X:
                    ' [A, B]}.
                    emptyList.Add(cinfoc)

                    ' Dictionary keys are compared case-sensitively, while the exclusion tests
                    ' above use ToLower. Cube types that differ only in case therefore pass the
                    ' same checks but form separate buckets.
                    cubeCategoryMap.Add(stringCubeType, emptyList)
                End If

            Next

            ' LOOP 1: For each row, collect the cell values of the mapped columns into property sets.

            ' - Iterate info table rows:
            For Each row As RowView In co_infoTable.InScopeRows

                ' - Export value row?
                If Not _instanceIds.ContainsKey(row.KeyValue) Then Continue For

                ' - Retrieve row group
                measureGroup = Nothing
                ' When IsLocked is True, measureGroup stays Nothing and the identity check inside
                ' the column loop never skips a column. TryGetValue also leaves it Nothing for
                ' rows without a stored state.
                If Not IsLocked Then _rowStates.TryGetValue(row, measureGroup)

                ' Each category yields its own ValueGroup for this row, so a row can join several
                ' property sets, one per cube type.
                For Each cubeCategoryKey As String In cubeCategoryMap.Keys

                    If cubeCategoryMap(cubeCategoryKey).Count > 0 Then

                        ' - Create reference to property set and property type in columns
                        prSetRef = New ValueGroup(cubeCategoryKey)

                        propertySetName = String.Empty
                        propertyGroupName = String.Empty
                        materialName = String.Empty

                        ' Cells whose status is not Value are skipped, as are columns whose
                        ' identity cannot be resolved. An empty cell therefore adds nothing to the
                        ' group.
                        For Each columnFilter As ColumnView In cubeCategoryMap(cubeCategoryKey)

                            ' - Get info from columns with a value
                            If row.Cells(columnFilter.Key).Status <> CellStatus.Value OrElse Not TryGetViewColumnIdentity(columnFilter, columnIdentity) Then Continue For

                            ' - If there's a measure group defined on that row, examine if a property with this identity is already defined. If so, ignore that column.
                            If Not IsLocked AndAlso measureGroup IsNot Nothing AndAlso measureGroup.Identities.ContainsKey(columnIdentity) Then
                                ' Prevents a property already held by the row's measure group from
                                ' being exported a second time from the column.
                                Continue For
                            End If

                            ' - Property set name
                            propertySetName = columnIdentity.Metadata.Item(StringLookup.StringTable.GetString(18950)).Value
                            ' Set name, group name and material all become part of the CellSortKey
                            ' below. The same cell value under a different set, group or material
                            ' gives a different key.
                            propertyGroupName = columnIdentity.Metadata.Item(StringLookup.StringTable.GetString(18970)).Value
                            materialName = columnIdentity.Metadata.Item(StringLookup.StringTable.GetString(18990)).Value

                            ' - Create measure type
                            measureTypeKey = New CellSortKey(row.Cells(columnFilter.Key), propertySetName, propertyGroupName, materialName)

                            ' The key derives its column type from the cell. On a mismatch a
                            ' warning is reported and the cell is neither written nor added to the
                            ' group.
                            If columnFilter.ColumnType <> measureTypeKey.GetColumnType() Then
                                Application.ReportWarning(StringLookup.StringTable.GetString(19110))
                                Continue For
                            End If

                            ' Only the first occurrence of a key calls WriteCell. When the write
                            ' fails nothing is cached, so a later row with an equal key calls
                            ' WriteCell again.
                            If Not rowpropertyvalues.ContainsKey(measureTypeKey) Then
                                If WriteCell(measureTypeKey, measureTypeId) Then
                                    rowpropertyvalues.Add(measureTypeKey, measureTypeId)
                                Else
                                    Application.ReportWarning(StringLookup.StringTable.GetString(19014))
                                End If
                            End If

                            ' The group gathers the key of every remaining column in this category
                            ' for the current row.
                            prSetRef.AddItem(measureTypeKey)
                        Next

                        ' A row with no valued, matching cells in this category produces no
                        ' property set entry.
                        If prSetRef.HasItems() Then
                            ' Runs after all items are added and before the group is used as a
                            ' dictionary key below.
                            prSetRef.Refresh()

                            ' Rows whose groups compare equal share one entry. For example, if
                            ' rows 1 and 7 yield equal groups, the list becomes [ref1, ref7], and
                            ' the set is written once for both rows.
                            If Not rowPropertySets.ContainsKey(prSetRef) Then
                                smv = New List(Of ReferenceValue)
                                smv.Add(row.Reference)
                                rowPropertySets.Add(prSetRef, smv)
                            Else
                                ' - Add row reference to the existing value list
                                rowPropertySets(prSetRef).Add(row.Reference)
                            End If
                        End If

                    End If
                Next
            Next

            ' LOOP 2: Write the collected property sets.
            For Each propertyGroupKey As ValueGroup In rowPropertySets.Keys

                ' Each distinct group is written once, together with every row that produced it
                ' and the shared key-to-id cache.
                WriteRowsPropertySet(propertyGroupKey, rowPropertySets(propertyGroupKey), rowpropertyvalues)

            Next

            ' - Free memory used during internal mapping of info table
            cubeCategoryMap.Clear()
            ' Clearing the dictionaries releases the grouped keys and row references before the
            ' references are dropped.
            rowPropertySets.Clear()
            rowpropertyvalues.Clear()

            cubeCategoryMap = Nothing
            rowPropertySets = Nothing
            rowpropertyvalues = Nothing

        End Sub

#End Region

#Region "Unit conversion"

        ''' <summary>
        ''' Converts a measure into the model's unit for the given unit type. NaN is returned when
        ''' the cell unit cannot be converted, after reporting an error that names the property. NaN
        ''' is also returned for unit types not listed here, with no error reported. The value is
        ''' cast to MeasureValue, so callers must pass a measure.
        ''' </summary>
        Private Function ConvertMeasureToUnit(ByVal propertyName As String, ByVal value As CellValueBase, ByVal hostUnitType As UnitType, ByVal cellUnitDefinition As UnitDefinitionBase) As Double
            Dim theValue As Double = Double.NaN

            ' Every listed case except Dimensionless follows the same pattern: check that the cell
            ' unit converts to the model's unit for that type, then convert. For example, a Length
            ' cell is converted into _model.Units.LengthUnit.
            Select Case hostUnitType
                Case UnitType.Pressure
                    If Application.UnitUtility.CanConvertMeasureValue(cellUnitDefinition, _model.Units.PressureUnit) Then
                        theValue = Application.UnitUtility.ConvertMeasureValue(CType(value, MeasureValue).Value, cellUnitDefinition, _model.Units.PressureUnit)
                    Else
                        Application.ReportError(StringLookup.StringTable.GetString(19832) & propertyName)
                    End If

                Case UnitType.SoundPressure
                    If Application.UnitUtility.CanConvertMeasureValue(cellUnitDefinition, _model.Units.SoundPressureUnit) Then
                        theValue = Application.UnitUtility.ConvertMeasureValue(CType(value, MeasureValue).Value, cellUnitDefinition, _model.Units.SoundPressureUnit)
                    Else
                        Application.ReportError(StringLookup.StringTable.GetString(19934) & propertyName)
                    End If

                Case UnitType.Temperature
                    If Application.UnitUtility.CanConvertMeasureValue(cellUnitDefinition, _model.Units.TemperatureUnit) Then
                        theValue = Application.UnitUtility.ConvertMeasureValue(CType(value, MeasureValue).Value, cellUnitDefinition, _model.Units.TemperatureUnit)
                    Else
                        Application.ReportError(StringLookup.StringTable.GetString(20036) & propertyName)
                    End If

                Case UnitType.ThermalTransmittance
                    If Application.UnitUtility.CanConvertMeasureValue(cellUnitDefinition, _model.Units.ThermalTransmittanceUnit) Then
                        theValue = Application.UnitUtility.ConvertMeasureValue(CType(value, MeasureValue).Value, cellUnitDefinition, _model.Units.ThermalTransmittanceUnit)
                    Else
                        Application.ReportError(StringLookup.StringTable.GetString(20138) & propertyName)
                    End If

                Case UnitType.Angle
                    If Application.UnitUtility.CanConvertMeasureValue(cellUnitDefinition, _model.Units.AngleUnit) Then
                        theValue = Application.UnitUtility.ConvertMeasureValue(CType(value, MeasureValue).Value, cellUnitDefinition, _model.Units.AngleUnit)
                    Else
                        Application.ReportError(StringLookup.StringTable.GetString(19322) & propertyName)
                    End If

                Case UnitType.Mass
                    If Application.UnitUtility.CanConvertMeasureValue(cellUnitDefinition, _model.Units.MassUnit) Then
                        theValue = Application.UnitUtility.ConvertMeasureValue(CType(value, MeasureValue).Value, cellUnitDefinition, _model.Units.MassUnit)
                    Else
                        Application.ReportError(StringLookup.StringTable.GetString(19628) & propertyName)
                    End If

                Case UnitType.Power
                    If Application.UnitUtility.CanConvertMeasureValue(cellUnitDefinition, _model.Units.PowerUnit) Then
                        theValue = Application.UnitUtility.ConvertMeasureValue(CType(value, MeasureValue).Value, cellUnitDefinition, _model.Units.PowerUnit)
                    Else
                        Application.ReportError(StringLookup.StringTable.GetString(19730) & propertyName)
                    End If

                Case UnitType.Time
                    If Application.UnitUtility.CanConvertMeasureValue(cellUnitDefinition, _model.Units.TimeUnit) Then
                        theValue = Application.UnitUtility.ConvertMeasureValue(CType(value, MeasureValue).Value, cellUnitDefinition, _model.Units.TimeUnit)
                    Else
                        Application.ReportError(StringLookup.StringTable.GetString(20240) & propertyName)
                    End If

                Case UnitType.Volume
                    If Application.UnitUtility.CanConvertMeasureValue(cellUnitDefinition, _model.Units.VolumeUnit) Then
                        theValue = Application.UnitUtility.ConvertMeasureValue(CType(value, MeasureValue).Value, cellUnitDefinition, _model.Units.VolumeUnit)
                    Else
                        Application.ReportError(StringLookup.StringTable.GetString(20342) & propertyName)
                    End If

                Case UnitType.VolumetricFlowRate
                    If Application.UnitUtility.CanConvertMeasureValue(cellUnitDefinition, _model.Units.VolumetricFlowrateUnit) Then
                        theValue = Application.UnitUtility.ConvertMeasureValue(CType(value, MeasureValue).Value, cellUnitDefinition, _model.Units.VolumetricFlowrateUnit)
                    Else
                        Application.ReportError(StringLookup.StringTable.GetString(20444) & propertyName)
                    End If

                Case UnitType.LinearVelocity
                    If Application.UnitUtility.CanConvertMeasureValue(cellUnitDefinition, _model.Units.LinearVelocityUnit) Then
                        theValue = Application.UnitUtility.ConvertMeasureValue(CType(value, MeasureValue).Value, cellUnitDefinition, _model.Units.LinearVelocityUnit)
                    Else
                        Application.ReportError(StringLookup.StringTable.GetString(20546) & propertyName)
                    End If

                ' The raw value is returned unchanged, and cellUnitDefinition is ignored.
                Case UnitType.Dimensionless
                    theValue = CType(value, MeasureValue).Value

                Case UnitType.Area
                    If Application.UnitUtility.CanConvertMeasureValue(cellUnitDefinition, _model.Units.AreaUnit) Then
                        theValue = Application.UnitUtility.ConvertMeasureValue(CType(value, MeasureValue).Value, cellUnitDefinition, _model.Units.AreaUnit)
                    Else
                        Application.ReportError(StringLookup.StringTable.GetString(19424) & propertyName)
                    End If

                Case UnitType.Length
                    If Application.UnitUtility.CanConvertMeasureValue(cellUnitDefinition, _model.Units.LengthUnit) Then
                        theValue = Application.UnitUtility.ConvertMeasureValue(CType(value, MeasureValue).Value, cellUnitDefinition, _model.Units.LengthUnit)
                    Else
                        Application.ReportError(StringLookup.StringTable.GetString(19526) & propertyName)
                    End If
            End Select

            ' theValue stays NaN unless a case above assigned it.
            Return theValue

        End Function

        ''' <summary>
        ''' CType throws InvalidCastException if the cell's column is not a MeasureValueColumn. The
        ''' column supplies the name, unit type and unit used for the conversion.
        ''' </summary>
        Private Function ConvertCellMeasure(ByVal cell As Cell) As Double
            Dim column As MeasureValueColumn = CType(cell.Column, MeasureValueColumn)
            Return ConvertMeasureToUnit(column.Name, cell.Value, column.UnitType, column.Unit)
        End Function

        ''' <summary>
        ''' The property's unit is resolved against _model before conversion, and its name is used
        ''' in any error report.
        ''' </summary>
        Private Function ConvertRowGroupProperty(ByVal groupProperty As RowGroupProperty) As Double
            Return ConvertMeasureToUnit(groupProperty.Name, groupProperty.Value, groupProperty.Definition.UnitType, groupProperty.Definition.Unit(_model))
        End Function

#End Region

    End Class

End Namespace
