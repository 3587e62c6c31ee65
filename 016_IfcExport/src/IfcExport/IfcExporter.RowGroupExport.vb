' Turns one row group into an IFC object in the engine model held by _modelHandle and returns the
' new instance id. ExportRowGroupToIfc first picks the entity name from the IFC version and the
' metadata m. It then writes the name and optional type attributes and walks the group properties.
' Plain values go through WriteGroupProperty, while summed references are resolved to table rows,
' built once through CreateIfcInstance and ProcessCell, and linked to the object. Everything
' depends on the shared _instanceIds map from row keys to instances, so rows in q_iv and q_conf
' must already have been exported before they can be linked.
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.Collections
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex.IfcEngine

Namespace IfcExport
Partial Friend NotInheritable Class IfcExporter

#Region "Q2Ds"

    ''' <summary>
    ''' Exports data from a group row 
    ''' </summary>
    ''' <param name="rowGroup">Row group to use as input</param>
    ''' <param name="entityName">IFC entity name for the main IFC object</param>
    ''' <param name="getAggregation">Create a configuration in IFC, based on the configuration rows</param>
    ''' <param name="m">Metadata to include in IFC export</param>
    ''' <param name="getElevation">Write the type attributes taken from the metadata</param>
    ''' <param name="q_iv">Derived rows from core query used for aggregation</param>
    ''' <param name="q_conf">Configuration rows from configuration query</param>
    ''' <param name="CoreStorey">Dictionary that receives the aggregation created for the row group</param>
    ''' <returns>IFC instance ID</returns>
    Friend Function ExportRowGroupToIfc(ByVal rowGroup As RowGroupBase, ByVal entityName As String, ByVal getAggregation As Boolean, ByVal m As MetadataReadonlyCollection, ByVal getElevation As Boolean, ByVal q_iv As Query.RowCollection, ByVal q_conf As Query.RowCollection, ByRef CoreStorey As Dictionary(Of RowGroupBase, Long)) As Long

        ' Reused for two aggregates: first the relation's member list, then the configuration's
        ' member list.
        Dim instAggr As Long
        Dim objectType As String
        Dim instIFC As Long
        Dim hasCoreParentTestColumn As Boolean
        Dim isRowGroupCore As Boolean
        Dim isLevel As Boolean
        Dim hasCoreParent As Boolean
        Dim predefinedType As String
        Dim instRelation As Long

        ' Filled by TryCollectRows from q_conf and only read when that call returns True.
        Dim q_conf_xref As Query.RowCollection
        Dim instConfig As Long

        isRowGroupCore = False
        hasCoreParentTestColumn = False
        hasCoreParent = False

        predefinedType = String.Empty
        objectType = String.Empty

        ' The group counts as core when at least one q_iv row already has an IFC instance. One
        ' match is enough, so the loop stops at the first hit; a Nothing or empty q_iv leaves the
        ' flag False.
        If q_iv IsNot Nothing AndAlso q_iv.Count > 0 Then
            For Each r As Row In q_iv
                If _instanceIds.ContainsKey(r.KeyValue) Then
                    isRowGroupCore = True
                    Exit For
                End If
            Next
        Else
            isRowGroupCore = False
        End If

        ' The relation is created up front because the aggregate built near the end is attached to
        ' it. Its members and relating object are filled in only after the main instance exists.
        If isRowGroupCore Then
            instRelation = sdaiCreateInstanceBN(_modelHandle, StringLookup.StringTable.GetString(26976))
            AssignGlobalId(instRelation)
        End If

        isLevel = False

        ' For IFC2x3 and IFC4, a missing metadata key replaces the caller's entity name and sets
        ' isLevel. It also forces getAggregation to False, so no configuration is exported
        ' whatever the caller passed; other versions keep the caller's values.
        If _ifcVersion = IfcVersion.Ifc2x3 Then
            If Not m.Contains(StringLookup.StringTable.GetString(27020)) Then
                entityName = StringLookup.StringTable.GetString(27046)
                isLevel = True
                getAggregation = False
            End If
        ElseIf _ifcVersion = IfcVersion.Ifc4 Then
            If Not m.Contains(StringLookup.StringTable.GetString(27066)) Then
                entityName = StringLookup.StringTable.GetString(27088)
                isLevel = True
                getAggregation = False
            End If
        End If

        ' entityName may have been replaced above, and the IFC2x3 entity check in the property
        ' loop compares against this final value.
        instIFC = sdaiCreateInstanceBN(_modelHandle, entityName)

        'base properties
        PutStringAttribute(instIFC, StringLookup.StringTable.GetString(27108), rowGroup.Name)

        ' Both values are read before any decision, because a level falls back to the predefined
        ' type for its object type. For example, a level with only predefined type P writes P as
        ' object type, together with the fixed enum value.
        If getElevation Then

            m.TryGetValue(StringLookup.StringTable.GetString(27120), predefinedType)
            m.TryGetValue(StringLookup.StringTable.GetString(27152), objectType)

            If isLevel Then
                If String.IsNullOrEmpty(objectType) Then objectType = predefinedType
                predefinedType = StringLookup.StringTable.GetString(27186)
            End If

            ' An object type wins over a predefined type: when present, it is written with a fixed
            ' enum value and the predefined type is ignored. The predefined type is written as the
            ' enum only when the object type is blank.
            If Not String.IsNullOrWhiteSpace(objectType) Then
                If _ifcVersion = IfcVersion.Ifc2x3 Then
                    PutStringAttribute(instIFC, StringLookup.StringTable.GetString(27212), objectType)
                    Call sdaiPutAttrBN(instIFC, StringLookup.StringTable.GetString(27236), sdaiENUM, GetUtf8Address(StringLookup.StringTable.GetString(27266)))
                ElseIf _ifcVersion = IfcVersion.Ifc4 Then
                    PutStringAttribute(instIFC, StringLookup.StringTable.GetString(27292), objectType)
                    Call sdaiPutAttrBN(instIFC, StringLookup.StringTable.GetString(27316), sdaiENUM, GetUtf8Address(StringLookup.StringTable.GetString(27348)))
                End If

            ElseIf Not String.IsNullOrEmpty(predefinedType) Then
                If _ifcVersion = IfcVersion.Ifc2x3 Then
                    Call sdaiPutAttrBN(instIFC, StringLookup.StringTable.GetString(27374), sdaiENUM, GetUtf8Address(predefinedType))
                ElseIf _ifcVersion = IfcVersion.Ifc4 Then
                    Call sdaiPutAttrBN(instIFC, StringLookup.StringTable.GetString(27404), sdaiENUM, GetUtf8Address(predefinedType))
                End If
            End If

        End If

        'create dataproperties
        For Each rgProp As RowGroupProperty In rowGroup.GroupProperties

            Dim dcProp As IdentityBase
            dcProp = rgProp.Definition.Identity

            ' Non-reference properties are written only when their identity metadata has the
            ' expected class and an attribute name, and the value is resolved. Reference
            ' properties instead need HasValue and Sum aggregation.
            If rgProp.Definition.DataType <> ColumnType.Reference Then
                If dcProp.Metadata.Contains(StringLookup.StringTable.GetString(27436)) Then
                    'all other properties

                    Dim dcClasss As String
                    Dim dcClasss_ As String

                    dcClasss = String.Empty

                    If dcProp.Metadata.TryGetValue(StringLookup.StringTable.GetString(27464), dcClasss) Then
                        If dcClasss = StringLookup.StringTable.GetString(27480) Then
                            dcClasss_ = String.Empty
                            If dcProp.Metadata.TryGetValue(StringLookup.StringTable.GetString(27496), dcClasss_) Then
                                If rgProp.HasResolvedValue Then

                                    If _ifcVersion = IfcVersion.Ifc2x3 Then
                                        ' Only for IFC2x3 and one particular entity name is a
                                        ' single attribute name remapped before writing; every
                                        ' other name passes through unchanged.
                                        If entityName = StringLookup.StringTable.GetString(27530) Then
                                            If dcClasss_.Equals(StringLookup.StringTable.GetString(27550)) Then
                                                dcClasss_ = StringLookup.StringTable.GetString(27582)
                                            End If
                                        End If
                                    End If

                                    ' The attribute name comes from metadata; WriteGroupProperty
                                    ' also receives m.
                                    Call WriteGroupProperty(dcClasss_, rgProp, instIFC, m)

                                    ' Writing a string property whose identity is GlobalIdentity
                                    ' sets the flag that suppresses the generated global id after
                                    ' the loop.
                                    If rgProp.Definition.DataType = ColumnType.String Then
                                        If dcProp Is GlobalIdentity Then hasCoreParentTestColumn = True
                                    End If

                                End If
                            End If
                        End If
                    End If

                End If
            ElseIf rgProp.HasValue Then
                If rgProp.Definition.DataType = ColumnType.Reference Then
                    If rgProp.Definition.AggregationType = AggregationType.Sum Then

                        'aggregation element
                        Dim instTemp As Long = 0
                        Dim rowRef As ReferenceValue = Nothing
                        rowRef = rgProp.Value

                        Dim dcClasss As String
                        dcClasss = String.Empty

                        If dcProp.Metadata.TryGetValue(StringLookup.StringTable.GetString(27600), dcClasss) Then
                            If dcClasss = StringLookup.StringTable.GetString(27616) Then

                                Dim dcType As String
                                dcType = String.Empty

                                If dcProp.Metadata.TryGetValue(StringLookup.StringTable.GetString(27632), dcType) Then
                                    If rgProp.HasResolvedValue Then

                                        ' _instanceIds caches one instance per row key, so a table
                                        ' row referenced by several groups is created and filled
                                        ' by ProcessCell only once. Later groups just link the
                                        ' cached instance. If TryGetTableRow fails, nothing is
                                        ' linked for this property.
                                        If Not _instanceIds.ContainsKey(rowRef.RowKey.Value) Then
                                            Dim tableRow As Row = Nothing
                                            If _model.Helper.TryGetTableRow(rowRef, tableRow) Then

                                                instTemp = CreateIfcInstance(_modelHandle, tableRow)
                                                ' The key is registered before the columns are
                                                ' processed, so the instance can already be found by
                                                ' its row key while ProcessCell fills it.
                                                _instanceIds.Add(tableRow.KeyValue, instTemp)

                                                'cubify data
                                                For Each col As ColumnBase In tableRow.Table.Columns
                                                    ProcessCell(_modelHandle, instTemp, tableRow, col)
                                                Next

                                                'add aggregate entity to parent
                                                Call sdaiPutAttrBN(instIFC, dcType, sdaiINSTANCE, instTemp)

                                            End If
                                        Else
                                            Call sdaiPutAttrBN(instIFC, dcType, sdaiINSTANCE, _instanceIds(rowRef.RowKey.Value))
                                        End If

                                        ' The flag is set for any resolved Sum reference with
                                        ' LocalIdentity, even when the target row could not be
                                        ' found. It prevents the owner link below.
                                        If rgProp.Definition.Identity Is LocalIdentity Then hasCoreParent = True

                                    End If
                                End If
                            End If
                        End If

                    End If
                End If
            End If
        Next

        ' Without a global-id property, the object gets a generated global id.
        If Not hasCoreParentTestColumn Then
            AssignGlobalId(instIFC)
        End If

        ' Objects with no LocalIdentity parent link receive _ownerHandle instead.
        If Not hasCoreParent Then
            Call sdaiPutAttrBN(instIFC, StringLookup.StringTable.GetString(27666), sdaiINSTANCE, _ownerHandle)
        End If

        'aggregate
        If isRowGroupCore Then

            ' CoreStorey.Add throws if this row group is already a key, so a group with a
            ' non-empty core set can be recorded only once per dictionary. Only q_iv rows that
            ' already have instances are appended, and the rest are skipped silently.
            instAggr = sdaiCreateAggrBN(instRelation, StringLookup.StringTable.GetString(27694))
            CoreStorey.Add(rowGroup, instAggr)

            For Each rowI As Row In q_iv
                If _instanceIds.ContainsKey(rowI.KeyValue) Then
                    Call sdaiAppend(instAggr, sdaiINSTANCE, _instanceIds(rowI.KeyValue))
                End If
            Next

            ' The main object becomes the relating side of the relation created at the start.
            Call sdaiPutAttrBN(instRelation, StringLookup.StringTable.GetString(27726), sdaiINSTANCE, instIFC)

        End If

        'configurations
        If getAggregation Then
            ' The configuration is created only when TryCollectRows succeeds. It gets its own
            ' global id, the owner, and the main object as its relating side.
            q_conf_xref = Nothing

            If TryCollectRows(q_conf, q_conf_xref) Then

                'create configuration per group object
                instConfig = sdaiCreateInstanceBN(_modelHandle, StringLookup.StringTable.GetString(27756))
                AssignGlobalId(instConfig)

                Call sdaiPutAttrBN(instConfig, StringLookup.StringTable.GetString(27806), sdaiINSTANCE, _ownerHandle)
                Call sdaiPutAttrBN(instConfig, StringLookup.StringTable.GetString(27834), sdaiINSTANCE, instIFC)

                instAggr = sdaiCreateAggrBN(instConfig, StringLookup.StringTable.GetString(27866))

                ' Collected rows without an exported instance are left out, so the member
                ' aggregate can end up empty.
                For Each rowC As Row In q_conf_xref
                    If _instanceIds.ContainsKey(rowC.KeyValue) Then
                        Call sdaiAppend(instAggr, sdaiINSTANCE, _instanceIds(rowC.KeyValue))
                    End If
                Next

            End If
        End If

        ' The relation and configuration handles are not returned; callers reach the relation's
        ' aggregate only through CoreStorey.
        Return instIFC
    End Function
#End Region

End Class
End Namespace
