' Turns single property values and value lists into cells of a DataCube table. TryMapValueType
' classifies a value by its runtime type and, for doubles, by its unit name, giving the column
' type, aggregation and unit type. GetOrCreatePropertyIdentity resolves the semantic identity of a
' flat property and caches it in a caller-supplied dictionary. GetOrAddColumn finds or creates the
' column for that identity from those mapped types, and AddCellValue writes the value into a row.
' The string pool index and identity cache are owned by the caller and keep state between calls,
' and type mismatches are reported as warnings rather than thrown.
Imports Belritro.simplebim.Developer.Core.Application
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.Units
Imports Belritro.simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex
Imports FeatureFlags

Namespace DataCubeInterop

    Partial Friend Class DataCubeAccessors

        ''' <summary>
        ''' Adds a value to the row in the given column, using the string pool for string values
        ''' </summary>
        Private Shared Sub AddCellValue(row As Row, propertyName As String, stringPoolIndex As Dictionary(Of String, Integer), valueType As ColumnType, aggregation As AggregationType, column As ColumnBase, propertySetName As String, value As Object)
            ' Single values and lists take separate branches; any other aggregation adds nothing
            ' to the row and reports nothing.
            If aggregation = AggregationType.Value Then
                ' A measure-value column is checked before the exact type match, so a Double,
                ' MeasureValue or Integer value is wrapped in a MeasureValue even when valueType
                ' differs from the column type.
                If column.ColumnType = ColumnType.MeasureValue Then
                    Dim measure As MeasureValue = Nothing
                    If valueType = ColumnType.MeasureValue Then
                        measure = New MeasureValue(DirectCast(value, Double))
                    ElseIf valueType = ColumnType.Double Then
                        measure = New MeasureValue(DirectCast(value, Double))
                    ElseIf valueType = ColumnType.Integer Then
                        ' Integer values reach this point as Long, so CInt narrows the value
                        ' before it is widened to Double, for example Long 5 becomes MeasureValue
                        ' 5.0; CInt raises an OverflowException for a Long outside the Integer
                        ' range.
                        measure = New MeasureValue(CDbl(CInt(value)))
                    End If
                    ' Any other value type, such as String, Boolean or Logical, leaves measure as
                    ' Nothing. It is reported with the property, property set and table names and
                    ' is not added.
                    If measure Is Nothing Then
                        ReportWarning(String.Format(StringLookup.GetString(7282), valueType, propertyName, propertySetName, row.Table.Name))
                    Else
                        row.Cells.AddUnsafe(column, measure)
                    End If
                ElseIf column.ColumnType <> valueType Then
                    ' For every other column the value type must equal the column type exactly; on
                    ' a mismatch only a warning is raised and the row gets no cell for this
                    ' property.
                    ReportWarning(String.Format(StringLookup.GetString(7430), valueType.ToString(), column.ColumnType, propertyName, propertySetName, row.Table.Name))
                ElseIf valueType = ColumnType.String Then
                    Dim index As Integer = 0
                    ' The pool maps each text to the string index already stored in the cube. A
                    ' repeated string, for example the same material name on many rows, reuses
                    ' that index instead of adding the text again.
                    If stringPoolIndex.TryGetValue(DirectCast(value, String), index) Then
                        row.Cells.AddStringCellWithIndex(column.Key, index)
                    Else
                        ' On a pool miss the text is added normally, and the new cell's
                        ' StringValue index is read back and recorded; TryGetValue has just shown
                        ' the key is absent, so Add cannot meet a duplicate.
                        Dim cell As Cell = row.Cells.Add(column.Key, DirectCast(value, String))
                        stringPoolIndex.Add(DirectCast(value, String), DirectCast(cell.Value, StringValue).Index)
                    End If
                ElseIf valueType = ColumnType.Double Then
                    ' DirectCast requires the boxed value to be a Double; a value of another boxed
                    ' type raises an InvalidCastException.
                    row.Cells.AddUnsafe(column, DirectCast(value, Double))
                ElseIf valueType = ColumnType.Integer Then
                    ' Integer values arrive as Long, while the column holds 32-bit integers.
                    ' Values outside the Integer range are reported as a warning and no cell is
                    ' added.
                    If CLng(value) <= Integer.MaxValue AndAlso CLng(value) >= Integer.MinValue Then
                        ' After the range check the conversion cannot overflow, so the 32-bit cell
                        ' always holds the exact value.
                        row.Cells.AddUnsafe(column, Convert.ToInt32(value))
                    Else
                        ReportWarning(String.Format(StringLookup.GetString(7558), value.ToString(), propertyName, propertySetName, row.Table.Name))
                    End If
                ElseIf valueType = ColumnType.Boolean Then
                    ' Boolean and Logical values are unboxed as they are, with no conversion.
                    row.Cells.AddUnsafe(column, DirectCast(value, Boolean))
                ElseIf valueType = ColumnType.Logical Then
                    row.Cells.AddUnsafe(column, DirectCast(value, LogicalType))
                End If
            ElseIf aggregation = AggregationType.List Then
                ' For lists a measure-value column expects value to be a MeasureValueList already;
                ' unlike the single-value branch, no other list type is converted here.
                If column.ColumnType = ColumnType.MeasureValue Then
                    row.Cells.Add(column.Key, DirectCast(value, MeasureValueList))
                ElseIf column.ColumnType <> valueType Then
                    ' A list whose element type differs from the column type is only warned about,
                    ' so no list cell is added.
                    ReportWarning(String.Format(StringLookup.GetString(7694), valueType.ToString(), column.ColumnType, propertyName, propertySetName, row.Table.Name))
                ElseIf valueType = ColumnType.String Then
                    ' Each cast must match the runtime list type; a list of another type raises an
                    ' InvalidCastException.
                    row.Cells.Add(column.Key, DirectCast(value, StringValueList))
                ElseIf valueType = ColumnType.Double Then
                    row.Cells.Add(column.Key, DirectCast(value, DoubleValueList))
                ElseIf valueType = ColumnType.Integer Then
                    row.Cells.Add(column.Key, DirectCast(value, IntegerValueList))
                ElseIf valueType = ColumnType.Boolean Then
                    row.Cells.Add(column.Key, DirectCast(value, BooleanValueList))
                ElseIf valueType = ColumnType.Logical Then
                    row.Cells.Add(column.Key, DirectCast(value, LogicalValueList))
                End If
            End If
        End Sub

        ''' <summary>
        ''' Returns the column of the identity, creating it if it does not exist yet
        ''' </summary>
        Private Shared Function GetOrAddColumn(table As Table, valueType As ColumnType, aggregation As AggregationType, unit As UnitType, addClassification As Boolean, identity As SemanticIdentity) As ColumnBase
            Dim column As ColumnBase = Nothing
            ' The lookup is by the identity's key, and a column is created only when this lookup
            ' yields Nothing.
            column = table.Columns(identity.Key)
            ' With an Unknown value type or None aggregation no column is created, so the method
            ' can return Nothing and callers must handle that.
            If column Is Nothing AndAlso (valueType <> ColumnType.Unknown And aggregation <> AggregationType.None) Then
                If valueType = ColumnType.MeasureValue Then
                    ' Measure columns are created from the unit type and other columns from the
                    ' value type; the unit argument has no effect for non-measure values.
                    column = table.Columns.Add(identity, unit, aggregation)
                Else
                    column = table.Columns.Add(identity, valueType, aggregation)
                End If
                ' The shared cached classification is attached only when a column is created, so
                ' an existing column is returned without any classification change.
                If addClassification Then
                    column.Classifications.Add(_cachedClassification)
                End If
            End If
            Return column
        End Function

        ''' <summary>
        ''' Returns the identity of a flat property, reusing identities that were already created
        ''' </summary>
        Private Shared Function GetOrCreatePropertyIdentity(p21Index As Long, table As Table, ifcClass As String, isType As Boolean, identityCache As Dictionary(Of String, SemanticIdentity), isForeign As Boolean, propertyName As String, propertySetName As String, shortName As String) As SemanticIdentity
            Dim identity As SemanticIdentity = Nothing
            Dim attributeName As String
            ' Type properties get an attribute name formatted from a lookup string, so they stay
            ' apart from occurrence properties with the same name.
            If isType Then
                attributeName = String.Format(StringLookup.GetString(7822), propertyName)
            Else
                attributeName = propertyName
            End If

            'Foreign attributes
            If isForeign Then
                ' A foreign property skips the identity cache. Its identity is fetched on every
                ' call using the class name joined with the attribute name, and a warning is
                ' reported each time.
                identity = Identities.GetFlatForeignAttributeIdentity(ifcClass & attributeName, attributeName, String.Format(StringLookup.GetString(7846), propertyName, ifcClass), table.Cube)
                ' The internal index is turned into the entity's line number in the P21 file so
                ' the warning can point to it.
                Dim p21Line As Long = IfcEngine.internalGetP21Line(p21Index)
                ReportWarning(String.Format(StringLookup.GetString(7870), propertySetName, propertyName, ifcClass, p21Line))
                Return identity
            End If

            'Identities to avoid duplicates
            Dim key As String = String.Empty
            ' Type and occurrence properties use different key builders, so the same property and
            ' set name on a type and on an occurrence get separate identities.
            If isType Then
                key = Identities.GetFlatPropertySingleValueIdentityKeyForType(ifcClass, propertyName, propertySetName)
            Else
                key = Identities.GetFlatPropertySingleValueIdentityKey(ifcClass, propertyName, propertySetName)
            End If
            ' On a cache hit the table name and short name passed in are not used, so the identity
            ' built by the first call for a key is the one that is kept.
            If Not identityCache.TryGetValue(key, identity) Then
                If isType Then
                    identity = Identities.GetFlatPropertySingleValueIdentityForType(table.Name, ifcClass, propertyName, propertySetName, shortName, table.Cube)
                Else
                    identity = Identities.GetFlatPropertySingleValueIdentity(table.Name, ifcClass, propertyName, propertySetName, shortName, table.Cube)
                End If
                ' The new identity is cached under its own SourceKey, and later calls look up the
                ' key built above.
                identityCache.Add(identity.SourceKey, identity)
            End If
            Return identity
        End Function

        ''' <summary>
        ''' Maps a value and its unit name to the column type, type name, aggregation and unit type
        ''' </summary>
        Private Shared Function TryMapValueType(value As Object, unitName As String, ByRef mappedColumnType As ColumnType, ByRef typeName As String, ByRef aggregation As AggregationType, ByRef mappedUnitType As UnitType, ByRef unknownUnit As Boolean) As Boolean
            ' Runtime type decides the mapping: String, Double, Long, Boolean and LogicalType are
            ' recognised. Any other value returns False and leaves every ByRef output, aggregation
            ' included, as the caller set it.
            If TypeOf value Is String Then
                mappedColumnType = ColumnType.String
                typeName = StringLookup.GetString(8032)
                mappedUnitType = UnitType.None
                unknownUnit = False
            ElseIf TypeOf value Is Double Then
                ' Only doubles look at the unit name, which is upper-cased before it is compared;
                ' a Nothing unitName makes ToUpper throw, so callers must pass a string for double
                ' values.
                Select Case unitName.ToUpper()
                    ' Several unit names can share a case, so different spellings of one quantity
                    ' all map to the same unit type.
                    Case StringLookup.GetString(8048), StringLookup.GetString(8084), StringLookup.GetString(8142)
                        mappedColumnType = ColumnType.MeasureValue
                        typeName = StringLookup.GetString(8194)
                        mappedUnitType = UnitType.Area
                        unknownUnit = False
                    Case StringLookup.GetString(8222)
                        mappedColumnType = ColumnType.MeasureValue
                        typeName = StringLookup.GetString(8254)
                        mappedUnitType = UnitType.Volume
                        unknownUnit = False
                    Case StringLookup.GetString(8282)
                        mappedColumnType = ColumnType.MeasureValue
                        typeName = StringLookup.GetString(8318)
                        mappedUnitType = UnitType.Mass
                        unknownUnit = False
                    Case StringLookup.GetString(8346)
                        mappedColumnType = ColumnType.MeasureValue
                        typeName = StringLookup.GetString(8410)
                        mappedUnitType = UnitType.Energy
                        unknownUnit = False
                    Case StringLookup.GetString(8438)
                        mappedColumnType = ColumnType.MeasureValue
                        typeName = StringLookup.GetString(8490)
                        mappedUnitType = UnitType.LinearVelocity
                        unknownUnit = False
                    Case StringLookup.GetString(8518)
                        mappedColumnType = ColumnType.MeasureValue
                        typeName = StringLookup.GetString(8578)
                        mappedUnitType = UnitType.Power
                        unknownUnit = False
                    Case StringLookup.GetString(8606)
                        mappedColumnType = ColumnType.MeasureValue
                        typeName = StringLookup.GetString(8678)
                        mappedUnitType = UnitType.ThermodynamicTemperature
                        unknownUnit = False
                    Case StringLookup.GetString(8706), StringLookup.GetString(8750)
                        mappedColumnType = ColumnType.MeasureValue
                        typeName = StringLookup.GetString(8810)
                        mappedUnitType = UnitType.Time
                        unknownUnit = False
                    Case StringLookup.GetString(8838)
                        mappedColumnType = ColumnType.MeasureValue
                        typeName = StringLookup.GetString(8872)
                        mappedUnitType = UnitType.Pressure
                        unknownUnit = False
                    Case StringLookup.GetString(8900)
                        mappedColumnType = ColumnType.MeasureValue
                        typeName = StringLookup.GetString(8940)
                        mappedUnitType = UnitType.MassDensity
                        unknownUnit = False
                    Case StringLookup.GetString(8968)
                        mappedColumnType = ColumnType.MeasureValue
                        typeName = StringLookup.GetString(9018)
                        mappedUnitType = UnitType.Other
                        unknownUnit = False
                    Case StringLookup.GetString(9046)
                        mappedColumnType = ColumnType.MeasureValue
                        typeName = StringLookup.GetString(9078)
                        mappedUnitType = UnitType.Force
                        unknownUnit = False
                    Case StringLookup.GetString(9106)
                        mappedColumnType = ColumnType.MeasureValue
                        typeName = StringLookup.GetString(9138)
                        mappedUnitType = UnitType.Angle
                        unknownUnit = False
                    ' Some recognised unit names map to a plain Double column with UnitType.None
                    ' instead of a measure, so those values carry no unit.
                    Case StringLookup.GetString(9166)
                        mappedColumnType = ColumnType.Double
                        typeName = StringLookup.GetString(9216)
                        mappedUnitType = UnitType.None
                        unknownUnit = False
                    Case StringLookup.GetString(9232)
                        mappedColumnType = ColumnType.Double
                        typeName = StringLookup.GetString(9266)
                        mappedUnitType = UnitType.None
                        unknownUnit = False
                    Case StringLookup.GetString(9282)
                        mappedColumnType = ColumnType.MeasureValue
                        typeName = StringLookup.GetString(9316)
                        mappedUnitType = UnitType.Length
                        unknownUnit = False
                    Case StringLookup.GetString(9344)
                        mappedColumnType = ColumnType.Double
                        typeName = StringLookup.GetString(9362)
                        mappedUnitType = UnitType.None
                        unknownUnit = False
                    Case StringLookup.GetString(9378)
                        mappedColumnType = ColumnType.Double
                        typeName = StringLookup.GetString(9416)
                        mappedUnitType = UnitType.None
                        unknownUnit = False
                    Case StringLookup.GetString(9432)
                        mappedColumnType = ColumnType.Double
                        typeName = StringLookup.GetString(9470)
                        mappedUnitType = UnitType.None
                        unknownUnit = False
                    Case StringLookup.GetString(9486)
                        mappedColumnType = ColumnType.Double
                        typeName = StringLookup.GetString(9518)
                        mappedUnitType = UnitType.None
                        unknownUnit = False
                    ' An unrecognised unit name still gives a Double column but sets unknownUnit
                    ' to True, and that flag is the only thing that sets it apart from a known
                    ' unitless double.
                    Case Else
                        mappedColumnType = ColumnType.Double
                        typeName = StringLookup.GetString(9534)
                        mappedUnitType = UnitType.None
                        unknownUnit = True
                End Select
            ElseIf TypeOf value Is Long Then
                ' Long values map to an Integer column, and AddCellValue later checks that each
                ' value fits in 32 bits.
                mappedColumnType = ColumnType.Integer
                typeName = StringLookup.GetString(9550)
                mappedUnitType = UnitType.None
                unknownUnit = False
            ElseIf TypeOf value Is Boolean Then
                mappedColumnType = ColumnType.Boolean
                typeName = StringLookup.GetString(9568)
                mappedUnitType = UnitType.None
                unknownUnit = False
            ElseIf TypeOf value Is LogicalType Then
                mappedColumnType = ColumnType.Logical
                typeName = StringLookup.GetString(9586)
                mappedUnitType = UnitType.None
                unknownUnit = False
            Else
                Return False
            End If
            ' Every recognised value gets Value aggregation, so this mapping never produces List;
            ' list aggregation must come from elsewhere.
            aggregation = AggregationType.Value
            Return True
        End Function

    End Class

End Namespace
