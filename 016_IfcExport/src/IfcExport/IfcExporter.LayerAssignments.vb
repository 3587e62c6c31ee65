' Writes grouped property values onto IFC instances through IfcEngine SDAI calls. It also builds
' instances that tie shared property values to the instances already created for row groups.
' createLayerAssignments first scans every group's resolved properties and collects, under a
' document variable read from metadata, the property identities whose metadata names a fixed
' attribute. It then turns each group's matching values into RowGroupKeys, exports each distinct
' key once and gathers the keys into an ItemGroup, so groups with matching ItemGroups share one
' CreatePropertySet call. WriteGroupProperty and CreatePropertySet share _modelHandle and
' _ownerHandle, and references use the _instanceIds map so no referenced row is created twice.
Imports Belritro.simplebim.Developer.Core
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex
Imports System.Collections.ObjectModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Collections
Imports StringLookup
Imports RowGroupModel
Imports Inventory

Namespace IfcExport

    Partial Friend NotInheritable Class IfcExporter

        ''' <summary>
        ''' Chooses the SDAI type from the property's column data type and writes the cell value to
        ''' the named attribute of the given instance. Each branch casts the cell value with
        ''' DirectCast, so a value whose runtime type does not match its column type throws
        ''' InvalidCastException. Data types not listed write nothing.
        ''' </summary>
        Private Sub WriteGroupProperty(ByVal attributeName As String, ByVal rowGroupProperty As RowGroupProperty, ByVal instance As Long, ByVal rowMetadata As MetadataReadonlyCollection)

            Dim cellValue As CellValueBase = rowGroupProperty.Value
            Select Case rowGroupProperty.Definition.DataType
                Case ColumnType.MeasureValue
                    Dim measure As Double = ConvertRowGroupProperty(rowGroupProperty)
                    ' Reals and integers go to sdaiPutAttrBN through GetPinnedAddress, while the
                    ' Boolean branch passes its value directly.
                    IfcEngine.sdaiPutAttrBN(instance, attributeName, IfcEngine.sdaiREAL, GetPinnedAddress(DirectCast(cellValue, CellValues.MeasureValue).Value))

                Case ColumnType.[Double]
                    ' A Double column can hold either a MeasureValue or a DoubleValue cell, so the
                    ' runtime type picks the cast.
                    If TypeOf cellValue Is CellValues.MeasureValue Then
                        IfcEngine.sdaiPutAttrBN(instance, attributeName, IfcEngine.sdaiREAL, GetPinnedAddress(DirectCast(cellValue, CellValues.MeasureValue).Value))
                    Else
                        IfcEngine.sdaiPutAttrBN(instance, attributeName, IfcEngine.sdaiREAL, GetPinnedAddress(DirectCast(cellValue, CellValues.DoubleValue).Value))
                    End If

                Case ColumnType.[Boolean]
                    IfcEngine.sdaiPutAttrBN(instance, attributeName, IfcEngine.sdaiBOOLEAN, DirectCast(cellValue, CellValues.BooleanValue).Value)

                Case ColumnType.Logical
                    Dim logicalText As String = String.Empty
                    ' Each of the three logical states has its own string table entry, written as
                    ' an enumeration. Any other value leaves logicalText empty.
                    Select Case DirectCast(cellValue, CellValues.LogicalValue).Value
                        Case LogicalType.[True]
                            logicalText = StringTable.GetString(27902)
                        Case LogicalType.[False]
                            logicalText = StringTable.GetString(27908)
                        Case LogicalType.Unknown
                            logicalText = StringTable.GetString(27914)
                    End Select
                    IfcEngine.sdaiPutAttrBN(instance, attributeName, IfcEngine.sdaiENUM, GetUtf8Address(logicalText))

                Case ColumnType.[Integer]
                    IfcEngine.sdaiPutAttrBN(instance, attributeName, IfcEngine.sdaiINTEGER, GetPinnedAddress(DirectCast(cellValue, CellValues.IntegerValue).Value))

                Case ColumnType.[String]
                    Dim stringValue As String = DirectCast(cellValue, CellValues.StringValue).Value
                    Dim documentIRIVariable As String = String.Empty
                    Dim attributeKey As String
                    ' When the row metadata carries the document variable, the lookup key is that
                    ' variable formatted together with the attribute name. Otherwise the
                    ' definition's source key is used. The key alone decides whether the string is
                    ' written as an enumeration.
                    If rowMetadata.TryGetValue(StringTable.GetString(27920), documentIRIVariable) Then
                        attributeKey = String.Format(StringTable.GetString(27950), documentIRIVariable, attributeName)
                    Else
                        attributeKey = rowGroupProperty.Definition.Identity.SourceKey
                    End If

                    ' Keys present in AttributeGroups mark enumeration attributes. Every leading
                    ' and trailing dot is stripped before the value is written as sdaiENUM, so
                    ' "..X.." becomes "X".
                    If AttributeGroups.ContainsKey(attributeKey) Then
                        Dim dot As Char = "."c
                        stringValue = stringValue.TrimEnd(dot)
                        stringValue = stringValue.TrimStart(dot)
                        IfcEngine.sdaiPutAttrBN(instance, attributeName, IfcEngine.sdaiENUM, GetPackedAddress(stringValue))
                    Else
                        ' Null or empty plain strings are skipped, leaving the attribute unset
                        ' rather than written as an empty string.
                        If Not String.IsNullOrEmpty(stringValue) Then
                            PutStringAttribute(instance, attributeName, stringValue)
                        End If
                    End If

                Case ColumnType.Reference
                    ' Single references write one instance handle and list references fill an
                    ' aggregate. Other aggregation types write nothing.
                    If rowGroupProperty.Definition.AggregationType = AggregationType.Single Then
                        Dim instanceHandle As Long = 0
                        Dim referenceValue As CellValues.ReferenceValue = Nothing
                        referenceValue = DirectCast(rowGroupProperty.Value, CellValues.ReferenceValue)
                        ' A referenced row that was already exported is reused from _instanceIds.
                        ' Otherwise it is created here on demand.
                        If _instanceIds.ContainsKey(referenceValue.RowKey.Value) Then
                            IfcEngine.sdaiPutAttrBN(instance, attributeName, IfcEngine.sdaiINSTANCE, _instanceIds(referenceValue.RowKey.Value))
                        Else
                            Dim rowRowGroupProjection As Row = Nothing
                            ' If the referenced row cannot be resolved, the attribute stays unset
                            ' and nothing is reported.
                            If _model.Helper.TryGetTableRow(referenceValue, rowRowGroupProjection) Then
                                ' The handle is registered in _instanceIds before ProcessCell runs
                                ' over the row's columns. Any later lookup of this row key,
                                ' including one made while those cells are processed, therefore
                                ' gets this instance.
                                instanceHandle = CreateIfcInstance(_modelHandle, rowRowGroupProjection)
                                _instanceIds.Add(rowRowGroupProjection.KeyValue, instanceHandle)
                                For Each col As ColumnBase In rowRowGroupProjection.Table.Columns
                                    ProcessCell(_modelHandle, instanceHandle, rowRowGroupProjection, col)
                                Next
                                IfcEngine.sdaiPutAttrBN(instance, attributeName, IfcEngine.sdaiINSTANCE, instanceHandle)
                            End If
                        End If
                    ElseIf rowGroupProperty.Definition.AggregationType = AggregationType.List Then
                        Dim referenceValues As CellValues.ReferenceValueList = Nothing
                        referenceValues = DirectCast(rowGroupProperty.Value, CellValues.ReferenceValueList)
                        ' The aggregate is created on the attribute before the loop, so it exists
                        ' even when no reference resolves.
                        Dim propertyValueList As Long = IfcEngine.sdaiCreateAggrBN(instance, attributeName)

                        For Each referenceItem As CellValues.ReferenceValue In referenceValues
                            ' Unresolvable references are dropped without a warning. Appended
                            ' handles keep the order of the reference list.
                            If Not _instanceIds.ContainsKey(referenceItem.RowKey.Value) Then
                                Dim referencedRow As Row = Nothing
                                If _model.Helper.TryGetTableRow(referenceItem, referencedRow) Then
                                    Dim referencedInstance As Long = 0
                                    referencedInstance = CreateIfcInstance(_modelHandle, referencedRow)
                                    _instanceIds.Add(referencedRow.KeyValue, referencedInstance)
                                    For Each col As ColumnBase In referencedRow.Table.Columns
                                        ProcessCell(_modelHandle, referencedInstance, referencedRow, col)
                                    Next
                                    IfcEngine.sdaiAppend(propertyValueList, IfcEngine.sdaiINSTANCE, referencedInstance)
                                End If
                            Else
                                IfcEngine.sdaiAppend(propertyValueList, IfcEngine.sdaiINSTANCE, _instanceIds(referenceItem.RowKey.Value))
                            End If
                        Next
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' Keys are row groups and values are the instance handles already created for them. These
        ''' handles end up in the aggregate written by CreatePropertySet.
        ''' </summary>
        Friend Sub createLayerAssignments(ByVal groupsOfCertainType As Dictionary(Of RowViewGroup, Long))

            ' Maps a document variable from property metadata to the identities of the properties
            ' that carry it, gathered across all groups.
            Dim dicGeneric_docIRI_rgPropDocIRI_rgPropValues As New Dictionary(Of String, List(Of IdentityBase))

            ' Maps each distinct ItemGroup to the instance handles of the groups that produced it.
            Dim dic_DocIRIvalue_handler As New ChainedBigDictionary(Of ItemGroup, List(Of Long))(1000)
            ' Maps each distinct RowGroupKey to its exported instance, so an identical value found
            ' in several groups is exported once.
            Dim dic_propValue_instanceHandler As New ChainedBigDictionary(Of RowGroupKey, Long)(200)

            For Each g As RowViewGroup In groupsOfCertainType.Keys

                Dim properThisGroup As RowGroupBase = g.ModelGroup
                For Each prop As RowGroupProperty In properThisGroup.GroupProperties
                    If prop.HasResolvedValue Then
                        Dim propertyIdentifier As IdentityBase = prop.Definition.Identity
                        ' Only resolved properties whose metadata holds both required entries, and
                        ' whose name attribute equals the fixed string, are collected.
                        If propertyIdentifier.Metadata.Contains(StringTable.GetString(27968)) AndAlso propertyIdentifier.Metadata.Contains(StringTable.GetString(27996)) Then
                            Dim theRowGroupDefIdentMetadata_Name_ATTRIBUTE As String = propertyIdentifier.Metadata.Item(StringTable.GetString(28012)).Value
                            If theRowGroupDefIdentMetadata_Name_ATTRIBUTE = StringTable.GetString(28028) Then
                                Dim docIRIVariable As String = propertyIdentifier.Metadata.Item(StringTable.GetString(28054)).Value
                                ' The same identity is appended again for every group that has it,
                                ' so a list can hold duplicates.
                                If dicGeneric_docIRI_rgPropDocIRI_rgPropValues.ContainsKey(docIRIVariable) Then
                                    dicGeneric_docIRI_rgPropDocIRI_rgPropValues(docIRIVariable).Add(prop.Definition.Identity)
                                Else
                                    Dim list As New List(Of IdentityBase)
                                    list.Add(prop.Definition.Identity)
                                    dicGeneric_docIRI_rgPropDocIRI_rgPropValues.Add(docIRIVariable, list)
                                End If
                            End If
                        End If
                    End If
                Next
            Next

            ' The second pass indexes each group's own properties by identity key and builds one
            ' ItemGroup per document variable.
            For Each g As KeyValuePair(Of RowViewGroup, Long) In groupsOfCertainType
                Dim rgGeometryProprtyForLayerAssignment As RowGroupBase = g.Key.ModelGroup

                Dim groupPropsDefinedBy = New Dictionary(Of IdentityKey, RowGroupProperty)

                For Each prop As RowGroupProperty In rgGeometryProprtyForLayerAssignment.GroupProperties
                    ' Dictionary.Add throws if one group has two properties with the same identity
                    ' key.
                    groupPropsDefinedBy.Add(prop.Definition.Identity.Key, prop)
                Next

                For Each docNS As String In dicGeneric_docIRI_rgPropDocIRI_rgPropValues.Keys
                    If dicGeneric_docIRI_rgPropDocIRI_rgPropValues(docNS).Count > 0 Then

                        ' The ItemGroup is named after the document variable, and
                        ' CreatePropertySet writes that name onto the instance it creates.
                        Dim handler As New ItemGroup(docNS)

                        Dim layerAssignment_Name = String.Empty
                        Dim layerAssignment_Description = String.Empty
                        Dim colocatedGroupDoc = String.Empty

                        For Each rgPropDefinitionIdentity As IdentityBase In dicGeneric_docIRI_rgPropDocIRI_rgPropValues(docNS)
                            Dim r As RowGroupProperty = Nothing
                            ' Collected identities that this group lacks, or has without a
                            ' resolved value, are skipped.
                            If groupPropsDefinedBy.TryGetValue(rgPropDefinitionIdentity.Key, r) Then
                                If r.HasResolvedValue Then

                                    ' Name, description and colocated document come from the
                                    ' definition metadata and, together with the property, form
                                    ' the RowGroupKey.
                                    layerAssignment_Name = rgPropDefinitionIdentity.Metadata.Item(StringTable.GetString(28080)).Value
                                    layerAssignment_Description = rgPropDefinitionIdentity.Metadata.Item(StringTable.GetString(28100)).Value
                                    colocatedGroupDoc = rgPropDefinitionIdentity.Metadata.Item(StringTable.GetString(28120)).Value

                                    Dim propVarValue_instancehandler As New RowGroupKey(r, layerAssignment_Name, layerAssignment_Description, colocatedGroupDoc)
                                    ' A key whose ColumnKind disagrees with the definition's data
                                    ' type is reported and left out of the ItemGroup.
                                    If r.Definition.DataType = propVarValue_instancehandler.ColumnKind() Then

                                        If Not dic_propValue_instanceHandler.ContainsKey(propVarValue_instancehandler) Then 'Check if property value is already handled

                                            Dim instHandle As Long
                                            ' A key whose export fails is not added to the
                                            ' dictionary but still reaches AddItem below.
                                            ' CreatePropertySet then finds no instance for it and
                                            ' reports a second warning.
                                            If TryExportValue(propVarValue_instancehandler, instHandle) Then
                                                dic_propValue_instanceHandler.Add(propVarValue_instancehandler, instHandle)
                                            Else
                                                Application.ReportWarning(StringTable.GetString(28144))
                                            End If

                                        End If

                                        handler.AddItem(propVarValue_instancehandler)

                                    Else
                                        Application.ReportWarning(StringTable.GetString(28240))
                                    End If
                                End If
                            End If
                        Next

                        If handler.HasItems Then
                            ' The hash is recomputed only once all items are added, so ContainsKey
                            ' below compares the finished ItemGroup with those from earlier
                            ' groups. A match appends this group's handle to the existing list.
                            handler.RecalculateHash()

                            If Not dic_DocIRIvalue_handler.ContainsKey(handler) Then
                                Dim ls = New List(Of Long)
                                ls.Add(g.Value)
                                dic_DocIRIvalue_handler.Add(handler, ls)

                            Else
                                dic_DocIRIvalue_handler(handler).Add(g.Value)
                            End If

                        End If

                    End If

                Next
            Next

            'CREATE INSTANCES
            For Each handler As ItemGroup In dic_DocIRIvalue_handler.Keys
                ' One call per distinct ItemGroup, each receiving every group handle collected
                ' under it.
                CreatePropertySet(handler, dic_DocIRIvalue_handler(handler), dic_propValue_instanceHandler)
            Next

            ' The local maps are emptied and released once every assignment has been written.
            dicGeneric_docIRI_rgPropDocIRI_rgPropValues.Clear()
            dic_DocIRIvalue_handler.Clear()
            dic_propValue_instanceHandler.Clear()

            dicGeneric_docIRI_rgPropDocIRI_rgPropValues = Nothing
            dic_DocIRIvalue_handler = Nothing
            dic_propValue_instanceHandler = Nothing
        End Sub

        ''' <summary>
        ''' Creates two instances of entity types named in the string table and gives each a global
        ''' id and the owner reference. The exported value instances for the ItemGroup's keys go
        ''' into an aggregate on the second instance. The first instance receives the group handles
        ''' in another aggregate plus a reference to the second instance.
        ''' </summary>
        Friend Sub CreatePropertySet(ByVal handler As ItemGroup, ByVal rows As List(Of Long), ByVal propertySingleValueInstancies As ChainedBigDictionary(Of RowGroupKey, Long))

            Dim belriTroNewInst As Long = IfcEngine.sdaiCreateInstanceBN(_modelHandle, StringTable.GetString(28452))
            AssignGlobalId(belriTroNewInst)

            Dim createdRootInstances As Long = IfcEngine.sdaiCreateInstanceBN(_modelHandle, StringTable.GetString(28506))
            AssignGlobalId(createdRootInstances)

            ' The second instance takes the ItemGroup's name, which is the document variable.
            PutStringAttribute(createdRootInstances, StringTable.GetString(28538), handler.Name)
            IfcEngine.sdaiPutAttrBN(createdRootInstances, StringTable.GetString(28550), IfcEngine.sdaiINSTANCE, _ownerHandle)

            Dim hasAssignments As Long = IfcEngine.sdaiCreateAggrBN(createdRootInstances, StringTable.GetString(28578))

            For Each valueGroupInstHandle As RowGroupKey In handler.Items
                ' Keys with no exported instance, from a failed TryExportValue, are reported and
                ' skipped.
                If propertySingleValueInstancies.ContainsKey(valueGroupInstHandle) Then
                    IfcEngine.sdaiAppend(hasAssignments, IfcEngine.sdaiINSTANCE, propertySingleValueInstancies(valueGroupInstHandle))
                Else
                    Application.ReportWarning(StringTable.GetString(28608))
                End If
            Next

            IfcEngine.sdaiPutAttrBN(belriTroNewInst, StringTable.GetString(28708), IfcEngine.sdaiINSTANCE, _ownerHandle)
            Dim layers As Long = IfcEngine.sdaiCreateAggrBN(belriTroNewInst, StringTable.GetString(28736))

            ' Each handle appears in the order in which its group was visited in the second pass.
            For Each l As Long In rows
                IfcEngine.sdaiAppend(layers, IfcEngine.sdaiINSTANCE, l)
            Next
            ' Linking the first instance to the second completes the pair; both are created fresh
            ' on every call.
            IfcEngine.sdaiPutAttrBN(belriTroNewInst, StringTable.GetString(28768), IfcEngine.sdaiINSTANCE, createdRootInstances)

        End Sub

    End Class

End Namespace
