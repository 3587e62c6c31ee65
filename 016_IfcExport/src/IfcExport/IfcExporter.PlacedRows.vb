' Builds IFC model content from data-cube table rows through IfcEngine calls that share the
' exporter's model handle, owner handle and the _instanceIds map from row keys to created
' instances. WriteRowProperties creates one instance of a given class, copies typed row properties
' into its attributes, and resolves reference values through _instanceIds. It then records which
' property identities belong to each mapped row view. ExportTableRows walks the main table's
' reference graph with CollectReferencedRows, which links rows that already have instances through
' two kinds of relationship instances, so _instanceIds must be filled before it runs.
' ExportPlacedRows transforms connected rows by matrices taken from the rows they reference.
Imports System.Collections.ObjectModel
Imports Belritro.simplebim.Developer.Core
Imports Belritro.simplebim.Developer.Core.Application
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.Collections
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Query
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.simplebim.Developer.Core.Math.Double
Imports Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex
Imports StringLookup


Namespace IfcExport

    Partial Friend NotInheritable Class IfcExporter

        ''' <summary>
        ''' Creates one instance of ifcClass and returns its handle through instance. Each property
        ''' is written to the attribute named in its metadata, with the encoding chosen by the
        ''' property's data type. If the StringTable.IsEnabled check fails, nothing is created and
        ''' both ByRef arguments are left unchanged.
        ''' </summary>
        Private Sub WriteRowProperties(ByVal ifcClass As String, rowViews As RowViewCollection,
                               properties As List(Of RowGroupProperty), ByRef instance As Int64, ByRef rowToInstanceDictionary As Dictionary(Of RowView, IdentitySet))
            If StringTable.IsEnabled(264) Then
                instance = 0
                ' The new instance gets a global id, a string attribute holding the class name
                ' itself, and the shared owner handle, before any property attributes are written.
                instance = IfcEngine.sdaiCreateInstanceBN(_modelHandle, ifcClass)
                AssignGlobalId(instance)
                PutStringAttribute(instance, StringTable.GetString(34022), ifcClass)
                IfcEngine.sdaiPutAttrBN(instance, StringTable.GetString(34034), IfcEngine.sdaiINSTANCE, _ownerHandle)

                For Each prop In properties

                    ' A property is skipped when it has no value, when its identity has no
                    ' metadata, or when the metadata lacks the attribute-name entry. Data types
                    ' not matched below are skipped as well.
                    If prop.HasValue Then

                        Dim metadata As Identification.MetadataCollection = prop.Definition.Identity.Metadata
                        If metadata IsNot Nothing Then

                            Dim attributeName As String = String.Empty
                            If metadata.TryGetValue(StringTable.GetString(34062), attributeName) Then


                                If prop.Definition.DataType = Columns.ColumnType.[String] Then
                                    Dim value As String = CType(prop.Value, StringValue).Value
                                    ' Empty or null strings produce no attribute, so the attribute
                                    ' stays unset rather than being written as an empty value.
                                    If Not String.IsNullOrEmpty(value) Then
                                        Dim attributeGroup As String = String.Empty
                                        Dim attributeIdentityKey As String
                                        ' The lookup key is built from the metadata group plus the
                                        ' attribute name when a group is present. Otherwise it
                                        ' falls back to the identity's SourceKey.
                                        If metadata.TryGetValue(StringTable.GetString(34082), attributeGroup) Then
                                            attributeIdentityKey = Libraries.IFC4.Identities.GetAttributeIdentityKey(attributeGroup, attributeName)
                                        Else
                                            attributeIdentityKey = prop.Definition.Identity.SourceKey
                                        End If
                                        ' Keys listed in AttributeGroups are written as
                                        ' enumeration values from a UTF-8 buffer. All other
                                        ' strings go through PutStringAttribute.
                                        If AttributeGroups.ContainsKey(attributeIdentityKey) Then
                                            IfcEngine.sdaiPutAttrBN(instance, attributeName, IfcEngine.sdaiENUM, GetUtf8Address(value))
                                        Else
                                            PutStringAttribute(instance, attributeName, value)
                                        End If
                                    End If


                                ElseIf prop.Definition.DataType = Columns.ColumnType.[Double] Then
                                    IfcEngine.sdaiPutAttrBN(instance, attributeName, IfcEngine.sdaiREAL, GetPinnedAddress(CType(prop.Value, DoubleValue).Value))

                                ElseIf prop.Definition.DataType = Columns.ColumnType.Reference Then

                                    If prop.Definition.AggregationType = AggregationType.Scalar Then
                                        Dim rValue As ReferenceValue = CType(prop.Value, ReferenceValue)
                                        ' The attribute is set only when the referenced row
                                        ' already has an instance. Otherwise it is left unset.
                                        If _instanceIds.ContainsKey(rValue.RowKey.Value) Then
                                            IfcEngine.sdaiPutAttrBN(instance, attributeName, IfcEngine.sdaiINSTANCE, _instanceIds(rValue.RowKey.Value))
                                        End If

                                    ElseIf prop.Definition.AggregationType = AggregationType.List Then
                                        Dim rValueArray As ReferenceValueList = CType(prop.Value, ReferenceValueList)

                                        ' This pre-scan keeps empty aggregates from being created.
                                        ' For example, with three references of which one is
                                        ' mapped, the aggregate gets one member; with none mapped,
                                        ' no aggregate is created at all.
                                        Dim hasClass As Boolean = False
                                        For Each rv In rValueArray
                                            If _instanceIds.ContainsKey(rv.RowKey.Value) Then
                                                hasClass = True
                                                Exit For
                                            End If
                                        Next
                                        If hasClass Then
                                            Dim aggr As Int64 = IfcEngine.sdaiCreateAggrBN(instance, attributeName)
                                            For Each rv In rValueArray
                                                If _instanceIds.ContainsKey(rv.RowKey.Value) Then

                                                    IfcEngine.sdaiAppend(aggr, IfcEngine.sdaiINSTANCE, _instanceIds(rv.RowKey.Value))
                                                End If
                                            Next
                                        End If
                                    End If

                                ElseIf prop.Definition.DataType = Columns.ColumnType.[Boolean] Then
                                    IfcEngine.sdaiPutAttrBN(instance, attributeName, IfcEngine.sdaiBOOLEAN, CType(prop.Value, BooleanValue).Value)

                                ElseIf prop.Definition.DataType = Columns.ColumnType.MeasureValue Then

                                    If prop.Definition.AggregationType = AggregationType.Scalar Then
                                        Dim mValue As MeasureValue = CType(prop.Value, MeasureValue)
                                        Dim value As Double = mValue.Value
                                        IfcEngine.sdaiPutAttrBN(instance, attributeName, IfcEngine.sdaiREAL, GetPinnedAddress(value))

                                    ElseIf prop.Definition.AggregationType = AggregationType.List Then

                                        Dim mValueArray As MeasureValueList = CType(prop.Value, MeasureValueList)
                                        ' A non-null list with zero items still creates an
                                        ' aggregate, which stays empty.
                                        If mValueArray IsNot Nothing Then
                                            Dim aggr As Int64 = IfcEngine.sdaiCreateAggrBN(instance, attributeName)
                                            For Each mValue In mValueArray.Items
                                                IfcEngine.sdaiAppend(aggr, IfcEngine.sdaiREAL, GetPinnedAddress(mValue.Value))
                                            Next
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next

                'Connect all the rowViews with the appropriate ifc class instance value
                For Each view As RowView In rowViews
                    ' Only row views whose key has an instance are linked. The loop runs over
                    ' every property, including ones skipped above for having no value.
                    If _instanceIds.ContainsKey(view.KeyValue) Then
                        For Each prop In properties
                            ' The first property creates the view's IdentitySet and later ones are
                            ' added to it. For example, with two properties and a view not yet
                            ' present, the view ends with one set holding both identities.
                            If rowToInstanceDictionary.ContainsKey(view) Then
                                rowToInstanceDictionary(view).Identities.Add(prop.Definition.Identity, False)
                            Else
                                Dim stuff As New IdentitySet(False)
                                stuff.Identities.Add(prop.Definition.Identity, False)
                                rowToInstanceDictionary.Add(view, stuff)
                            End If

                        Next
                    End If
                Next
            End If
        End Sub

        Friend Sub ExportTableRows()


            ' If there is no main table or it has no rows, an error is reported and no traversal
            ' happens.
            If MainTable Is Nothing OrElse MainTable.Rows.Count = 0 Then
                ReportError(StringTable.GetString(34108))
                Exit Sub
            End If

            ' One visited dictionary is shared across every top-level call. Each row is therefore
            ' processed at most once in the whole pass, even when it is reachable from several
            ' main rows or through a cycle.
            Dim stateDictionary As New Dictionary(Of Row, Boolean)

            For Each tableRow As Row In MainTable.Rows
                ' Nothing is passed for both result collections. Whatever a top-level row without
                ' an instance hands back is discarded.
                CollectReferencedRows(tableRow, Nothing, Nothing, stateDictionary)
            Next
        End Sub
        Friend Sub ExportPlacedRows()

            If StringTable.IsEnabled(268) Then

                ' Receives the rows referenced by the main row under the lookup key below.
                Dim connectedRows As RowCollection = Nothing
                If MainTable Is Nothing OrElse MainTable.Rows.Count = 0 Then
                    ReportError(StringTable.GetString(34198))
                    Exit Sub
                End If

                Dim datacube_loc As Matrix4
                ' Only the first main-table row is examined. Either its connected rows are
                ' transformed and the method returns, or an error is reported and the method
                ' returns.
                For Each row1 As Row In MainTable.Rows

                    If row1.Helper.TryGetReferencedRows(StringTable.GetString(34288), connectedRows) Then

                        For Each row2 As Row In connectedRows

                            Dim connectedRow As Row = Nothing
                            ' A connected row with no referenced row to read a matrix from is
                            ' transformed with a default-constructed Matrix4.
                            If Not row2.Helper.TryGetReferencedRow(StringTable.GetString(34314), connectedRow) Then
                                TransformLine(row2, row2, New Matrix4, 0)
                                Continue For
                            End If
                            datacube_loc = GetMatrix4(connectedRow)
                            ' The matrix read from the referenced row is normalized before it is
                            ' applied to the connected row.
                            datacube_loc.Normalize()
                            TransformLine(row2, row2, datacube_loc, 0)
                        Next
                        Exit Sub
                    End If

                    ReportError(StringTable.GetString(34380))
                    Exit Sub
                Next
            End If

        End Sub

        ''' <summary>
        ''' Recursively follows a row's references and gathers child rows into aggregated and
        ''' contained groups. At the nearest ancestor that has an instance, it creates one
        ''' relationship instance per non-empty group. Ancestors without instances pass their groups
        ''' upward through the two ByRef results.
        ''' </summary>
        Friend Sub CollectReferencedRows(ByVal parentRow As Row, ByRef aggregatedResult As RowCollection, ByRef containedResult As RowCollection,
                                         ByRef visitedRows As Dictionary(Of Row, Boolean))
            If StringTable.IsEnabled(272) Then
                Dim instanceId As Int64 = 0
                Dim referencedRows As RowCollection = Nothing
                Dim hasInstance As Boolean = False

                ' The visited check comes before any other work, so a cycle in the reference graph
                ' ends here instead of recursing forever.
                If visitedRows.ContainsKey(parentRow) Then Exit Sub
                visitedRows.Add(parentRow, False)

                hasInstance = _instanceIds.TryGetValue(parentRow.KeyValue, instanceId)
                ' When the row has no references under this key, the method returns before the
                ' instance check. No relationships are created for it, and the result collections
                ' are left unchanged.
                If Not parentRow.Helper.TryGetReferencedRows(StringTable.GetString(34470), referencedRows) Then Exit Sub

                Dim aggregatedRows As New RowCollection
                Dim containedRows As New RowCollection

                For Each referencedRow As Row In referencedRows
                    ' Rows in tables with a classification key are skipped entirely, including
                    ' their own references.
                    If HasClassificationKey(referencedRow.Table) Then Continue For

                    ' Only referenced rows that already have an instance are grouped. The tests
                    ' run in order and the first match wins: most tests route the row into the
                    ' aggregated group, and only the last routes it into the contained group. A
                    ' row that matches none is still recursed into below.
                    If _instanceIds.ContainsKey(referencedRow.KeyValue) Then
                        If HasClassificationWithoutExclusion(referencedRow.Table) AndAlso HasClassificationWithoutExclusion(parentRow.Table) Then
                            aggregatedRows.Add(referencedRow)
                        ElseIf IsRestrictedTable(referencedRow.Table) AndAlso HasClassificationWithoutExclusion(parentRow.Table) Then
                            aggregatedRows.Add(referencedRow)
                        ElseIf parentRow.Table.Identities.Contains(StringTable.GetString(34496)) Then
                            aggregatedRows.Add(referencedRow)
                        ElseIf HasClassificationWithoutExclusion(referencedRow.Table) AndAlso IsRestrictedTable(parentRow.Table) Then
                            containedRows.Add(referencedRow)
                        End If
                    End If

                    ' Results coming back from the child are merged into this row's groups and
                    ' then reset to Nothing. Without the reset, the next sibling's call would see
                    ' them and they would be merged again.
                    CollectReferencedRows(referencedRow, aggregatedResult, containedResult, visitedRows)
                    If aggregatedResult IsNot Nothing Then
                        aggregatedRows.Merge(aggregatedResult)
                        aggregatedResult = Nothing
                    End If
                    If containedResult IsNot Nothing Then
                        containedRows.Merge(containedResult)
                        containedResult = Nothing
                    End If
                Next

                ' A row without an instance cannot own a relationship, so it hands its groups to
                ' the caller. For example, if A has an instance, B does not, and C qualifies under
                ' B's tests, then B returns C upward and A's relationship includes C.
                If Not hasInstance Then
                    aggregatedResult = aggregatedRows
                    containedResult = containedRows
                    Exit Sub
                End If

                ' Creates the relationship instance, attaches an aggregate for its children, and
                ' sets this row's instance as the relating side, followed by a global id and the
                ' owner handle.
                If aggregatedRows.Count > 0 Then
                    Dim aggregation As Int64 = 0
                    Dim relationship As Int64 = 0
                    relationship = IfcEngine.sdaiCreateInstanceBN(_modelHandle, StringTable.GetString(34530))
                    aggregation = IfcEngine.sdaiCreateAggrBN(relationship, StringTable.GetString(34566))
                    IfcEngine.sdaiPutAttrBN(relationship, StringTable.GetString(34598), IfcEngine.sdaiINSTANCE, instanceId)
                    AssignGlobalId(relationship)
                    IfcEngine.sdaiPutAttrBN(relationship, StringTable.GetString(34630), IfcEngine.sdaiINSTANCE, _ownerHandle)

                    For Each aggregatedRow As Row In aggregatedRows
                        Dim childId As Int64 = 0
                        ' Children are added through a fresh instance lookup, so a row without an
                        ' instance adds nothing.
                        If _instanceIds.TryGetValue(aggregatedRow.KeyValue, childId) Then
                            IfcEngine.sdaiAppend(aggregation, IfcEngine.sdaiINSTANCE, childId)
                        End If
                    Next
                End If

                ' The second relationship is built the same way as the first, but from the
                ' contained group and with its own class and attribute names.
                If containedRows.Count > 0 Then
                    Dim containment As Int64 = 0
                    Dim relationship As Int64 = 0
                    relationship = IfcEngine.sdaiCreateInstanceBN(_modelHandle, StringTable.GetString(34658))
                    containment = IfcEngine.sdaiCreateAggrBN(relationship, StringTable.GetString(34728))
                    IfcEngine.sdaiPutAttrBN(relationship, StringTable.GetString(34762), IfcEngine.sdaiINSTANCE, instanceId)
                    AssignGlobalId(relationship)
                    IfcEngine.sdaiPutAttrBN(relationship, StringTable.GetString(34800), IfcEngine.sdaiINSTANCE, _ownerHandle)

                    For Each containedRow As Row In containedRows
                        Dim childId As Int64 = 0
                        If _instanceIds.TryGetValue(containedRow.KeyValue, childId) Then
                            IfcEngine.sdaiAppend(containment, IfcEngine.sdaiINSTANCE, childId)
                        End If
                    Next
                End If
            End If
        End Sub
    End Class
End Namespace
