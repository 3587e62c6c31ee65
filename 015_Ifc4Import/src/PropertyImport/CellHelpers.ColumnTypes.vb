' Decides how an imported property value becomes a cube column. InferColumnType derives the column
' type, data type name, unit, IFC type name and aggregation from four inputs: the runtime type of
' the value, the property name, the IFC version and the import settings. Names and type labels are
' read from ResourceStrings.StringTable by number, so the same entry appears wherever different
' branches mean the same type. The other shared members are thin Object-typed wrappers that cast
' their arguments to data-model types and forward one call. There is also a warning reporter that
' suppresses repeats through a shared collection of messages already reported.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.Simplebim.Developer.Core.Units

Namespace PropertyImport
    Partial Friend Class CellHelpers

        ''' <summary>
        ''' All outputs come back through ByRef parameters, and the Boolean result only says whether
        ''' the value's runtime type was recognised. The recognised types are String, Double, Long,
        ''' Boolean and LogicalType, tested in that order. Nothing matches none of the TypeOf tests,
        ''' so it returns False.
        ''' </summary>
        Friend Shared Function InferColumnType(ByVal value As Object, ByVal propertyName As String, ByVal version As IfcVersion, ByVal settings As ImportContexts.ImportSettings, ByRef resultType As ColumnType, ByRef dataTypeName As String, ByRef aggregation As AggregationType, ByRef unit As UnitType, ByRef unresolved As Boolean, ByRef ifcTypeName As String) As Boolean
            ' These four outputs are reset before any type test. Even a False return therefore
            ' leaves aggregation Sum, unit None, unresolved False and ifcTypeName equal to
            ' propertyName.
            aggregation = AggregationType.Sum
            ifcTypeName = propertyName
            unresolved = False
            unit = UnitType.None

            If TypeOf value Is String Then
                ' On IFC4 the text of the value is not parsed. The column type comes only from
                ' propertyName, compared ignoring case against three table entries, and any other
                ' name gives a String column. ifcTypeName stays as propertyName in this branch.
                If version = IfcVersion.Ifc4 Then
                    If propertyName.Equals(ResourceStrings.StringTable.GetString(29944), StringComparison.OrdinalIgnoreCase) Then
                        resultType = ColumnType.[Date]
                        dataTypeName = ResourceStrings.StringTable.GetString(29962)
                    ElseIf propertyName.Equals(ResourceStrings.StringTable.GetString(29974), StringComparison.OrdinalIgnoreCase) Then
                        resultType = ColumnType.DateTime
                        dataTypeName = ResourceStrings.StringTable.GetString(30000)
                    ElseIf propertyName.Equals(ResourceStrings.StringTable.GetString(30020), StringComparison.OrdinalIgnoreCase) Then
                        resultType = ColumnType.TimeOfDay
                        dataTypeName = ResourceStrings.StringTable.GetString(30038)
                    Else
                        resultType = ColumnType.[String]
                        dataTypeName = ResourceStrings.StringTable.GetString(30060)
                    End If
                ElseIf settings.ParseDateStrings() Then
                    ' The tests run time of day, then date, then date-time, so a string accepted
                    ' by more than one test takes the first matching type. Reordering them changes
                    ' which column type such a value gets.
                    If TimeOfDayValue.IsValidTimeOfDay(CStr(value), True) Then
                        resultType = ColumnType.TimeOfDay
                        dataTypeName = ResourceStrings.StringTable.GetString(30038)
                        ifcTypeName = ResourceStrings.StringTable.GetString(30020)
                    ElseIf DateValue.IsValidDate(CStr(value), True) Then
                        resultType = ColumnType.[Date]
                        dataTypeName = ResourceStrings.StringTable.GetString(29962)
                        ifcTypeName = ResourceStrings.StringTable.GetString(29944)
                    ElseIf DateTimeValue.IsValidDateTime(CStr(ToStringValue(value)), True) Then
                        resultType = ColumnType.DateTime
                        dataTypeName = ResourceStrings.StringTable.GetString(30000)
                        ifcTypeName = ResourceStrings.StringTable.GetString(29974)
                    Else
                        resultType = ColumnType.[String]
                        dataTypeName = ResourceStrings.StringTable.GetString(30060)
                    End If
                Else
                    ' With parsing switched off, every string on a non-IFC4 version becomes a
                    ' String column, whatever its text.
                    resultType = ColumnType.[String]
                    dataTypeName = ResourceStrings.StringTable.GetString(30060)
                End If
            ElseIf TypeOf value Is Double Then
                ' Doubles are classified purely by property name. Select Case compares strings
                ' under the project's Option Compare setting, not with the OrdinalIgnoreCase
                ' comparison used for strings above. Names matched as measures become MeasureValue
                ' columns with a unit, while a few other matched names become plain Double columns
                ' with no unit.
                Select Case propertyName
                    ' Three different names share the Area unit, and the Angle case below likewise
                    ' accepts two names.
                    Case ResourceStrings.StringTable.GetString(30076), ResourceStrings.StringTable.GetString(30112), ResourceStrings.StringTable.GetString(30170)
                        resultType = ColumnType.MeasureValue
                        dataTypeName = ResourceStrings.StringTable.GetString(31222)
                        unit = UnitType.Area
                    Case ResourceStrings.StringTable.GetString(30222)
                        resultType = ColumnType.MeasureValue
                        dataTypeName = ResourceStrings.StringTable.GetString(31222)
                        unit = UnitType.Volume
                    Case ResourceStrings.StringTable.GetString(30254)
                        resultType = ColumnType.MeasureValue
                        dataTypeName = ResourceStrings.StringTable.GetString(31222)
                        unit = UnitType.Mass
                    Case ResourceStrings.StringTable.GetString(30290)
                        resultType = ColumnType.MeasureValue
                        dataTypeName = ResourceStrings.StringTable.GetString(31222)
                        unit = UnitType.Power
                    Case ResourceStrings.StringTable.GetString(30354)
                        resultType = ColumnType.MeasureValue
                        dataTypeName = ResourceStrings.StringTable.GetString(31222)
                        unit = UnitType.Density
                    Case ResourceStrings.StringTable.GetString(30406)
                        resultType = ColumnType.MeasureValue
                        dataTypeName = ResourceStrings.StringTable.GetString(31222)
                        unit = UnitType.Energy
                    Case ResourceStrings.StringTable.GetString(30466)
                        resultType = ColumnType.MeasureValue
                        dataTypeName = ResourceStrings.StringTable.GetString(31222)
                        unit = UnitType.Temperature
                    Case ResourceStrings.StringTable.GetString(30538), ResourceStrings.StringTable.GetString(30582)
                        resultType = ColumnType.MeasureValue
                        dataTypeName = ResourceStrings.StringTable.GetString(31222)
                        unit = UnitType.Angle
                    Case ResourceStrings.StringTable.GetString(30642)
                        resultType = ColumnType.MeasureValue
                        dataTypeName = ResourceStrings.StringTable.GetString(31222)
                        unit = UnitType.Pressure
                    Case ResourceStrings.StringTable.GetString(30676)
                        resultType = ColumnType.MeasureValue
                        dataTypeName = ResourceStrings.StringTable.GetString(31222)
                        unit = UnitType.Frequency
                    Case ResourceStrings.StringTable.GetString(30716)
                        resultType = ColumnType.MeasureValue
                        dataTypeName = ResourceStrings.StringTable.GetString(31222)
                        unit = UnitType.Speed
                    Case ResourceStrings.StringTable.GetString(30766)
                        resultType = ColumnType.MeasureValue
                        dataTypeName = ResourceStrings.StringTable.GetString(31222)
                        unit = UnitType.Force
                    Case ResourceStrings.StringTable.GetString(30798)
                        resultType = ColumnType.MeasureValue
                        dataTypeName = ResourceStrings.StringTable.GetString(31222)
                        unit = UnitType.Time
                    Case ResourceStrings.StringTable.GetString(30830)
                        resultType = ColumnType.MeasureValue
                        dataTypeName = ResourceStrings.StringTable.GetString(31222)
                        unit = UnitType.ThermalTransmittance
                    Case ResourceStrings.StringTable.GetString(30884)
                        resultType = ColumnType.MeasureValue
                        dataTypeName = ResourceStrings.StringTable.GetString(31222)
                        unit = UnitType.Illuminance
                    Case ResourceStrings.StringTable.GetString(30938)
                        resultType = ColumnType.MeasureValue
                        dataTypeName = ResourceStrings.StringTable.GetString(31222)
                        unit = UnitType.LuminousFlux
                    ' This name and the other unitless cases are recognised, yet they produce the
                    ' same Double column as the fallback, differing only in leaving unresolved
                    ' False.
                    Case ResourceStrings.StringTable.GetString(30978)
                        resultType = ColumnType.Double
                        dataTypeName = ResourceStrings.StringTable.GetString(31250)
                        unit = UnitType.None
                    Case ResourceStrings.StringTable.GetString(31028)
                        resultType = ColumnType.Double
                        dataTypeName = ResourceStrings.StringTable.GetString(31250)
                        unit = UnitType.None
                    Case ResourceStrings.StringTable.GetString(31062)
                        resultType = ColumnType.MeasureValue
                        dataTypeName = ResourceStrings.StringTable.GetString(31222)
                        unit = UnitType.Length
                    Case ResourceStrings.StringTable.GetString(31096)
                        resultType = ColumnType.Double
                        dataTypeName = ResourceStrings.StringTable.GetString(31250)
                        unit = UnitType.None
                    Case ResourceStrings.StringTable.GetString(31114)
                        resultType = ColumnType.Double
                        dataTypeName = ResourceStrings.StringTable.GetString(31250)
                        unit = UnitType.None
                    Case ResourceStrings.StringTable.GetString(31152)
                        resultType = ColumnType.Double
                        dataTypeName = ResourceStrings.StringTable.GetString(31250)
                        unit = UnitType.None
                    Case ResourceStrings.StringTable.GetString(31190)
                        resultType = ColumnType.Double
                        dataTypeName = ResourceStrings.StringTable.GetString(31250)
                        unit = UnitType.None
                    ' Only this branch sets unresolved. A caller can therefore tell an
                    ' unrecognised Double name from a known unitless one, even though both produce
                    ' the same column type, data type name and unit.
                    Case Else
                        resultType = ColumnType.Double
                        dataTypeName = ResourceStrings.StringTable.GetString(31250)
                        unit = UnitType.None
                        unresolved = True
                End Select
            ElseIf TypeOf value Is Long Then
                ' A Long whose property name matches this table entry, compared ignoring case, is
                ' stored as a DateTime column and gets the DateTime IFC type name. Every other
                ' Long becomes an Integer column.
                If propertyName.Equals(ResourceStrings.StringTable.GetString(10620), StringComparison.OrdinalIgnoreCase) Then
                    resultType = ColumnType.DateTime
                    dataTypeName = ResourceStrings.StringTable.GetString(30000)
                    ifcTypeName = ResourceStrings.StringTable.GetString(29974)
                Else
                    resultType = ColumnType.[Integer]
                    dataTypeName = ResourceStrings.StringTable.GetString(31266)
                    unit = UnitType.None
                End If
            ElseIf TypeOf value Is Boolean Then
                resultType = ColumnType.[Boolean]
                dataTypeName = ResourceStrings.StringTable.GetString(31284)
                unit = UnitType.None
            ElseIf TypeOf value Is LogicalType Then
                ' A LogicalType value gets a Logical column, separate from the Boolean case above,
                ' which matches only the .NET Boolean type.
                resultType = ColumnType.Logical
                dataTypeName = ResourceStrings.StringTable.GetString(31302)
                unit = UnitType.None
            Else
                ' Returning here skips the resultType and dataTypeName assignments, so callers
                ' must check the result before reading those two outputs.
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Deduplicates warnings by their exact text through the shared _processedKeys collection.
        ''' The first call with a given message records and reports it, and later calls with the
        ''' identical string do nothing. Messages that differ in any character count as distinct, so
        ''' variable details in the text defeat the suppression.
        ''' </summary>
        Private Shared Sub ReportWarningOnce(ByVal message As String)
            If Not _processedKeys.Contains(message) Then
                _processedKeys.Add(message)
                Belritro.Simplebim.Developer.Core.Application.ReportWarning(message)
            End If
        End Sub

        Friend Shared Function LookupString(ByVal o As Integer) As Object
            ' Returns the table string typed as Object, for callers that handle late-bound values.
            Return ResourceStrings.StringTable.GetString(o)
        End Function

        Friend Shared Sub MergeInverseColumns(ByVal model As Object)
            ' Casts to Model and forwards to Ifc2x3Merge, so a model of any other type raises
            ' InvalidCastException at the DirectCast.
            Ifc2x3Merge.MergeIfc2x3InverseColumns(DirectCast(model, Model))
        End Sub

        Friend Shared Function GetCube(ByVal item As Object) As Object
            ' item must be a ModelItemBase or a derived type. Nothing passes the cast and then
            ' fails when Cube is read.
            Return DirectCast(item, ModelItemBase).Cube
        End Function

        Friend Shared Function TrimStartChars(ByVal text As Object, ByVal trimChars As Object) As Object
            ' DirectCast performs no conversion, so the arguments must already be a String and a
            ' Char array. Only leading characters are removed: for example, text "00120" with
            ' trimChars {"0"c} returns "120".
            Return DirectCast(text, String).TrimStart(DirectCast(trimChars, Char()))
        End Function

        Friend Shared Function GetClassifications(ByVal cube As Object) As Object
            ' Returns the cube's Classifications as Object, and cube must be a Cube instance.
            Return DirectCast(cube, Cube).Classifications
        End Function

        Friend Shared Function GetTables(ByVal model As Object) As Object
            ' Follows the same cast-and-forward pattern as GetClassifications, reading Tables from
            ' a Model.
            Return DirectCast(model, Model).Tables
        End Function

    End Class
End Namespace
