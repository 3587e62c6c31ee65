' Turns single property values and value lists from the data cube into property instances in the
' open IFC model. WriteCell and DecubifyRowGroupPropertyToIFC each gather a name, a source
' identity, an aggregation type, a column type, an IFC type name, the cell value and optional unit
' information, then pass them to WriteValue. WriteValue creates one instance in the model held by
' _modelHandle, sets its name, and stores the value either as a single typed attribute or as an
' aggregate of typed members. The handle of the new instance goes back through a ByRef argument,
' and the Boolean result tells callers whether an instance exists.
Imports System.Collections.ObjectModel
Imports CellSorting
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex.IfcEngine
Imports Belritro.simplebim.Developer.Core.Units

Namespace IfcExport
    Partial Friend NotInheritable Class IfcExporter

#Region "Properties Decubification"

        ''' <summary>
        ''' Transfers a property from the DataCube into the IFC model.
        ''' <param name="propertyName">Name of the property to be written.</param>
        ''' <param name="identity">DataCube identity of the property to be written to IFC model.</param>
        ''' <param name="aggrationType">Aggregation type of the row group.</param>
        ''' <param name="dType">Data columns type (corresponds to the data type).</param>
        ''' <param name="pType">Datatype within IFC file data container</param>
        ''' <param name="dValue">Data to be written.</param>
        ''' <param name="uType">Unit type of the column property.</param>
        ''' <param name="uDef">Unit definition to be used for conversion.</param>
        ''' <param name="ifcEnt">Receives the created property instance.</param>
        ''' </summary>
        Friend Function WriteValue(propertyName As String, identity As IdentityBase, aggrationType As AggregationType, dType As ColumnType, pType As String, dValue As CellValueBase, uType As UnitType, uDef As UnitDefinitionBase, ByRef ifcEnt As Int64) As Boolean

            'Variables:
            Dim tADB As Int64
            ' Holds the attribute data block for numeric and boolean values; tADB serves string
            ' and enumeration values, and both are handed to the same attribute calls.
            Dim adbVal As Int64
            Dim tInstance As Int64
            ' Attribute name used by every single-value branch below; the list branches instead
            ' create aggregates under their own names from the string table.
            Dim attrName As String = StringLookup.StringTable.GetString(20648)

            ' The aggregation type picks which entity is created. Any type other than FirstItem or
            ' List leaves tInstance at its default of 0, which the check near the end turns into a
            ' False result.
            If aggrationType = AggregationType.FirstItem Then
                tInstance = sdaiCreateInstanceBN(_modelHandle, StringLookup.StringTable.GetString(20676))
            ElseIf aggrationType = AggregationType.List Then
                tInstance = sdaiCreateInstanceBN(_modelHandle, StringLookup.StringTable.GetString(20724))
            End If

            'make sure, that ifcPropType is in upper case:
            Dim ifcPropType As String
            ' A Nothing type name is kept as Nothing so that every later sdaiPutADBTypePath call,
            ' each guarded by an IsNot Nothing test, is skipped and values go in without a defined
            ' type path.
            If pType Is Nothing Then
                ifcPropType = Nothing
            Else
                ' For example "IfcLengthMeasure" becomes "IFCLENGTHMEASURE"; the upper-cased form
                ' is the one passed to each type path call.
                ifcPropType = pType.ToUpper
            End If

            ' The name is set before any value branch runs, so an instance whose value branch
            ' writes nothing still carries its name and is still returned as created.
            PutStringAttribute(tInstance, StringLookup.StringTable.GetString(20768), propertyName)

            '************************************************************************************
            Select Case aggrationType
                '#########################################################
                Case AggregationType.FirstItem
                    ' Each branch casts dValue to the cell value class for its column type; if the
                    ' cell's runtime class does not match, CType raises InvalidCastException
                    ' before anything is stored.
                    Select Case dType
                        Case ColumnType.Logical
                            Dim Logical_Value As Boolean = CType(dValue, BooleanValue).Value
                            ' BOOLEAN values go to sdaiCreateADB as the value itself, while REAL
                            ' and INTEGER values below are passed through GetPinnedAddress.
                            adbVal = sdaiCreateADB(sdaiBOOLEAN, Logical_Value)
                            If ifcPropType IsNot Nothing Then
                                ' Type path level 1 names the IFC defined type that wraps the
                                ' primitive value in the attribute data block.
                                sdaiPutADBTypePath(adbVal, 1, CType(GetPackedAddress(ifcPropType), IntPtr))
                            End If

                            sdaiPutAttrBN(tInstance, attrName, sdaiADB, adbVal)
                        Case ColumnType.MeasureValue
                            ' Measure values are converted with the column's unit type and unit
                            ' definition before being written; the plain Double branch below
                            ' writes its number unconverted.
                            Dim Real_Value As Double = ConvertMeasureToUnit(propertyName, dValue, uType, uDef)

                            adbVal = sdaiCreateADB(sdaiREAL, GetPinnedAddress(Real_Value))
                            If ifcPropType IsNot Nothing Then
                                sdaiPutADBTypePath(adbVal, 1, CType(GetPackedAddress(ifcPropType), IntPtr))
                            End If

                            sdaiPutAttrBN(tInstance, attrName, sdaiADB, adbVal)
                        Case ColumnType.String
                            Dim s As String = CType(dValue, StringValue).Value

                            ' Strings whose source key is registered in AttributeGroups are
                            ' written as enumeration values, not as text.
                            If AttributeGroups.ContainsKey(identity.SourceKey) Then
                                Dim c As Char = "."c
                                ' Trimming removes every leading and trailing dot, so
                                ' ".NOTDEFINED." becomes "NOTDEFINED", the bare name that a STEP
                                ' enumeration needs.
                                s = s.TrimEnd(c)
                                s = s.TrimStart(c)

                                tADB = sdaiCreateADB(sdaiENUM, GetUtf8Address(s))
                                If ifcPropType IsNot Nothing Then
                                    sdaiPutADBTypePath(tADB, 1, CType(GetPackedAddress(ifcPropType), IntPtr))
                                End If
                                sdaiPutAttrBN(tInstance, attrName, sdaiADB, tADB)
                            ElseIf Not String.IsNullOrEmpty(s) Then

                                ' Non-enumeration text is built by CreateStringValue and then gets
                                ' the same optional type path as the other values.
                                tADB = CreateStringValue(s)

                                If ifcPropType IsNot Nothing Then
                                    sdaiPutADBTypePath(tADB, 1, CType(GetPackedAddress(ifcPropType), IntPtr))
                                End If

                                sdaiPutAttrBN(tInstance, attrName, sdaiADB, tADB)
                            End If
                        Case ColumnType.Double
                            ' A Double column may hold a MeasureValue cell; either way the raw
                            ' number is written as REAL without unit conversion.
                            If TypeOf dValue Is MeasureValue Then
                                adbVal = sdaiCreateADB(sdaiREAL, GetPinnedAddress(CType(dValue, MeasureValue).Value))
                            Else
                                adbVal = sdaiCreateADB(sdaiREAL, GetPinnedAddress(CType(dValue, DoubleValue).Value))
                            End If
                            If ifcPropType IsNot Nothing Then
                                sdaiPutADBTypePath(adbVal, 1, CType(GetPackedAddress(ifcPropType), IntPtr))
                            End If
                            sdaiPutAttrBN(tInstance, attrName, sdaiADB, adbVal)
                        Case ColumnType.Integer
                            ' The integer is passed by pinned address, in the same way as the REAL
                            ' values.
                            adbVal = sdaiCreateADB(sdaiINTEGER, GetPinnedAddress(CType(dValue, IntegerValue).Value))
                            If ifcPropType IsNot Nothing Then
                                sdaiPutADBTypePath(adbVal, 1, CType(GetPackedAddress(ifcPropType), IntPtr))
                            End If
                            sdaiPutAttrBN(tInstance, attrName, sdaiADB, adbVal)
                        Case ColumnType.Logical
                            Dim s As String = String.Empty
                            Select Case CType(dValue, LogicalValue).Value
                                Case LogicalType.True
                                    s = StringLookup.StringTable.GetString(20780)
                                Case LogicalType.False
                                    s = StringLookup.StringTable.GetString(20786)
                                Case LogicalType.Unknown
                                    s = StringLookup.StringTable.GetString(20792)
                            End Select

                            tADB = sdaiCreateADB(sdaiENUM, GetUtf8Address(s))
                            If ifcPropType IsNot Nothing Then
                                sdaiPutADBTypePath(tADB, 1, CType(GetPackedAddress(ifcPropType), IntPtr))
                            End If
                            sdaiPutAttrBN(tInstance, attrName, sdaiADB, tADB)
                    End Select


                    '#########################################################
                Case AggregationType.List

                    ' List values are written as an aggregate that is created on the instance and
                    ' then filled one member at a time with sdaiAppend, each member being a typed
                    ' attribute data block.
                    Select Case dType
                        Case ColumnType.String
                            Dim cValue As StringValueList = CType(dValue, StringValueList)
                            ' If dValue is Nothing, the cast gives Nothing, no aggregate is
                            ' created, and the instance carries only its name.
                            If cValue IsNot Nothing Then
                                Dim ValList As Int64 = sdaiCreateAggrBN(tInstance, StringLookup.StringTable.GetString(20936))

                                'Getting data into ifc model ->
                                For Each s As String In cValue.Items
                                    ' Null or empty strings are dropped, so the IFC list can be
                                    ' shorter than the source list: three items with one empty
                                    ' give two members.
                                    If String.IsNullOrEmpty(s) = False Then

                                        tADB = CreateStringValue(s)

                                        If ifcPropType IsNot Nothing Then
                                            sdaiPutADBTypePath(tADB, 1, CType(GetPackedAddress(ifcPropType), IntPtr))
                                        End If

                                        sdaiAppend(ValList, sdaiADB, tADB)
                                    End If
                                Next
                            End If
                        Case ColumnType.Logical
                            Dim cValue As BooleanValueList = CType(dValue, BooleanValueList)
                            If cValue IsNot Nothing Then

                                ' Each Boolean member is created from the value itself and gets
                                ' the same optional type path as single values.
                                Dim ValList As Int64 = sdaiCreateAggrBN(tInstance, StringLookup.StringTable.GetString(20798))

                                For Each v As Boolean In cValue.Items
                                    tADB = sdaiCreateADB(sdaiBOOLEAN, v)
                                    If ifcPropType IsNot Nothing Then
                                        sdaiPutADBTypePath(tADB, 1, CType(GetPackedAddress(ifcPropType), IntPtr))
                                    End If
                                    sdaiAppend(ValList, sdaiADB, tADB)
                                Next
                            End If
                        Case ColumnType.Double
                            Dim cValue As DoubleValueList = CType(dValue, DoubleValueList)
                            If cValue IsNot Nothing Then

                                ' Each Double member is passed by pinned address as a REAL, with
                                ' no unit conversion.
                                Dim ValList As Int64 = sdaiCreateAggrBN(tInstance, StringLookup.StringTable.GetString(20822))

                                For Each v As Double In cValue.Items
                                    tADB = sdaiCreateADB(sdaiREAL, GetPinnedAddress(v))
                                    If ifcPropType IsNot Nothing Then
                                        sdaiPutADBTypePath(tADB, 1, CType(GetPackedAddress(ifcPropType), IntPtr))
                                    End If
                                    sdaiAppend(ValList, sdaiADB, tADB)
                                Next
                            End If
                        Case ColumnType.Integer
                            Dim cValue As IntegerValueList = CType(dValue, IntegerValueList)
                            If cValue IsNot Nothing Then

                                ' Integer members follow the same pattern as REAL members, with
                                ' sdaiINTEGER as the primitive type.
                                Dim ValList As Int64 = sdaiCreateAggrBN(tInstance, StringLookup.StringTable.GetString(20846))

                                For Each v As Integer In cValue.Items
                                    tADB = sdaiCreateADB(sdaiINTEGER, GetPinnedAddress(v))
                                    If ifcPropType IsNot Nothing Then
                                        sdaiPutADBTypePath(tADB, 1, CType(GetPackedAddress(ifcPropType), IntPtr))
                                    End If
                                    sdaiAppend(ValList, sdaiADB, tADB)
                                Next
                            End If

                        Case ColumnType.Logical

                            Dim cValue As LogicalValueList = CType(dValue, LogicalValueList)
                            If cValue IsNot Nothing Then
                                Dim ValList As Int64 = sdaiCreateAggrBN(tInstance, StringLookup.StringTable.GetString(20870))
                                Dim tl As LogicalValue
                                Dim s As String
                                For Each tl In cValue.Items
                                    s = String.Empty
                                    Select Case tl.Value
                                        Case LogicalType.True
                                            s = StringLookup.StringTable.GetString(20894)
                                        Case LogicalType.False
                                            s = StringLookup.StringTable.GetString(20900)
                                        Case LogicalType.Unknown
                                            s = StringLookup.StringTable.GetString(20906)
                                    End Select

                                    tADB = sdaiCreateADB(sdaiENUM, GetUtf8Address(s))
                                    If ifcPropType IsNot Nothing Then
                                        sdaiPutADBTypePath(tADB, 1, CType(GetPackedAddress(ifcPropType), IntPtr))
                                    End If
                                    sdaiAppend(ValList, sdaiADB, tADB)
                                Next
                            End If

                        Case ColumnType.MeasureValue
                            Dim cValue As MeasureValueList = CType(dValue, MeasureValueList)
                            If cValue IsNot Nothing Then

                                ' Members of a measure list are converted one by one with the same
                                ' unit type and unit definition the single-value measure branch
                                ' uses.
                                Dim ValList As Int64 = sdaiCreateAggrBN(tInstance, StringLookup.StringTable.GetString(20912))

                                For Each v As MeasureValue In cValue.Items
                                    ' Conversion is per item, so each list member is converted on
                                    ' its own and gets its own attribute data block.
                                    Dim Dec_Value As Double = ConvertMeasureToUnit(propertyName, v, uType, uDef)
                                    adbVal = sdaiCreateADB(sdaiREAL, GetPinnedAddress(Dec_Value))
                                    If ifcPropType IsNot Nothing Then
                                        sdaiPutADBTypePath(adbVal, 1, CType(GetPackedAddress(ifcPropType), IntPtr))
                                    End If
                                    sdaiAppend(ValList, sdaiADB, adbVal)
                                Next
                            End If

                        ' Column types not listed here add no value, but the instance with its
                        ' name is still returned.
                        Case Else

                    End Select
                    '#########################################################
                Case Else
                    '#########################################################
            End Select

            ' This test catches only a missing instance: a created instance whose value branch
            ' wrote nothing still yields True.
            If tInstance = 0 Then Return False 'Cancel if no instance was created!

            ' ifcEnt is assigned only on success; on False the caller's variable keeps whatever
            ' value it held before the call.
            ifcEnt = tInstance
            Return True
        End Function

#End Region


        ''' <summary>
        ''' Writes a single cell into the IFC model. Returns TRUE if a property instance was created, otherwise FALSE!
        ''' </summary>
        Friend Function WriteCell(ByVal sortKey As CellSortKey, ByRef ifcEntityInstance As Int64) As Boolean

            ' For measure columns the column is cast to MeasureValueColumnBase to supply its
            ' UnitType and Unit for conversion; this cast throws if the column has another class.
            If sortKey.GetColumnType() = ColumnType.MeasureValue Then
                Dim measureColumn As MeasureValueColumnBase = CType(sortKey.GetCell().Column, MeasureValueColumnBase)
                Return WriteValue(sortKey.GetPropertyName(), sortKey.GetCell().Column.SourceIdentity, sortKey.GetCell().Column.AggregationType, sortKey.GetCell().Column.ColumnType, sortKey.GetTypeName(), sortKey.GetCell().Value, measureColumn.UnitType, measureColumn.Unit, ifcEntityInstance)
            End If

            ' Non-measure columns pass UnitType.None and no unit definition, while every other
            ' argument comes from the sort key's cell and column, just as in the measure path.
            Return WriteValue(sortKey.GetPropertyName(), sortKey.GetCell().Column.SourceIdentity, sortKey.GetCell().Column.AggregationType, sortKey.GetCell().Column.ColumnType, sortKey.GetTypeName(), sortKey.GetCell().Value, UnitType.None, Nothing, ifcEntityInstance)
        End Function

        ''' <summary>
        ''' Translates RowGroupProperty values into the IFC model
        ''' </summary>
        Private Function DecubifyRowGroupPropertyToIFC(rowGroupProperty As RowGroupProperty, ByRef ifcEntity As Int64) As Boolean


            Dim tIdentity As IdentityBase
            Dim propName As String

            Dim propType As String

            Dim flag As Boolean

            propType = String.Empty
            propName = String.Empty
            tIdentity = Nothing
            flag = False

            'Property name and property type must be defined in identity -->
            ' if not, the property will not be transferred at all
            tIdentity = rowGroupProperty.Definition.Identity
            ' Both metadata entries must exist. AndAlso skips the type lookup when the name is
            ' missing, and if either is absent nothing is created and False is returned.
            If tIdentity.Metadata.TryGetValue(StringLookup.StringTable.GetString(20960), propName) AndAlso tIdentity.Metadata.TryGetValue(StringLookup.StringTable.GetString(20980), propType) Then
                flag = True
            End If

            If flag Then
                ' Aggregation, data type and unit type come from the property definition, and the
                ' unit definition is resolved against _model, so a row group property follows the
                ' same WriteValue path as a cell.
                Return WriteValue(propName, tIdentity, rowGroupProperty.Definition.AggregationType, rowGroupProperty.Definition.DataType, propType, rowGroupProperty.Value, rowGroupProperty.Definition.UnitType, rowGroupProperty.Definition.Unit(_model), ifcEntity)
            End If

            ' Reached only when the identity lacks the name or type metadata; ifcEntity is left
            ' untouched in that case.
            Return False

        End Function


    End Class
End Namespace
