' Builds group rows for the flat layer: every non-empty table classified under IfcObject is walked
' row by row. Each row's referenced rows, read through the jump column, become a manual row group
' named by the row's GUID. The group's classification is first found by
' TryGetEntityClassification, which matches the pair of tables against the group category tree.
' GetGroupClassification then narrows it to a child named after the row's name or referenced
' entity, creating that child when none matches. The row's own column values are copied onto the
' group as group properties.
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports DCLibraries = Belritro.simplebim.Developer.Core.Libraries.DC
Imports DCQuery = Belritro.simplebim.Developer.Core.DataCube.Query
Imports IFCClassifications = Belritro.simplebim.Developer.Core.Libraries.IFC2x3.Classifications
Imports IFCIdentities = Belritro.simplebim.Developer.Core.Libraries.IFC2x3.Identities
Imports Modules = Belritro.simplebim.Developer.Core.Modules.IFC2x3Layers

' Members of FlatLayer that nothing calls (no step of Process reaches them), built on names defined nowhere: kept out of the build (README).

Partial Public NotInheritable Class FlatLayer

#Region "COMPOSE Implementation"
    ''' <summary>
    ''' Needs the IfcObject inheritance classification in the cube; the group category
    ''' classifications are added before any table is walked.
    ''' </summary>
    Private Sub ComposeLayer(ByVal o As Model)
        '//------------------------------------------------------------------------Aggregation Members
        Dim aggregatedColumn As ColumnBase
        Dim aggregationSourceIdentity As Identification.IdentityBase
        '//------------------------------------------------------------------------Reference Members
        Dim jumpAttributeIdentity, referencedEntityIdentity As Identification.IdentityBase
        Dim referenceColumn As ColumnBase
        Dim referencedEntityColumn As ColumnBase = Nothing
        '//------------------------------------------------------------------------Environment Members
        Dim vReferences As DCQuery.RowCollection
        '//------------------------------------------------------------------------Value Members
        Dim vGUID As String
        Dim vReferenceValueList As ReferenceValueList
        '//------------------------------------------------------------------------Classificaiton Members
        Dim objectClassification As Identification.ClassificationBase
        '//------------------------------------------------------------------------Alternatives
        Dim parentAttributeIdentity As Identification.SemanticIdentity = Nothing
        Dim nameColumn As ColumnBase = Nothing
        '//------------------------------------------------------------------------Obtain the IFCObject classification
        objectClassification = CType(o.Cube.Classifications.Item(IFCClassifications.GetInheritanceHierarchyKey("IfcObject")), Identification.ClassificationBase)
        '//--------------------------------------------------------------------------------------Add Classifications
        DCLibraries.Classifications.AddGroupCategoryClassification(o)
        ' The classification returned here is the tree that TryGetEntityClassification searches
        ' for every pair of container and referenced tables.
        Dim attributeLocationClassification As Identification.ClassificationBase = IFCClassifications.AddToGroupCategoryClassification(o)
        '//--------------------------------------------------------------------------------------Enumerate through all IFC Tables According to Classification
        For Each iteratorTable As DataModel.Table In o.Tables.Where(Function(tbl As DataModel.Table) tbl.Rows.Count > 0 _
                                                                        AndAlso tbl.Classifications.Contains(objectClassification))
            ' Per-table state: att is refilled for each referenced table, and catAttributeIdentity
            ' receives the matching entity classification.
            Dim att As String = String.Empty
            Dim catAttributeIdentity As Identification.ClassificationBase = Nothing
            Dim groupClassification As Identification.ClassificationBase
            '//Obtain Attribute code (Jump Code)
            jumpAttributeIdentity = IFCIdentities.GetJumpAttributeIdentity("Name", "Globally Unique Identifier", "STEP Unique Identifier", o)
            aggregatedColumn = iteratorTable.Columns(jumpAttributeIdentity.Key)
            referencedEntityIdentity = IFCIdentities.GetJumpAttributeIdentity("Spatial Container", "STEP Reference", "STEP Definition", o)
            aggregationSourceIdentity = IFCIdentities.GetFlatAttributeIdentity("IFC Product Name", o)
            ' Looked up by name and may be Nothing; with no such column the referenced-entity
            ' fallback for the group term is not taken.
            referenceColumn = iteratorTable.Columns("Referenced Entity")
            ' Cleared before the lookup, so a table without a Name column does not keep the
            ' previous table's column.
            nameColumn = Nothing
            iteratorTable.TryGetColumnByName("Name", nameColumn)
            '//----------------------------------------------------------------------------Enumerate through IFC Product All Instances
            For Each tableRow As DataModel.Row In iteratorTable.Rows
                '//------------------------------------------------------------------------Obtain GUID if available
                If Not tableRow.Helper.TryGetString(Me.ColumnGUID, vGUID) Then vGUID = String.Empty
                '//------------------------------------------------------------------------Obtain References
                vReferences = New DCQuery.RowCollection()
                ' A row with no references in the jump column gets no group. vReferences is a
                ' fresh collection per row, so rows never share members; a row without a GUID uses
                ' an empty one, which also names its group.
                If tableRow.Helper.TryGetReferencedRows(aggregatedColumn, vReferences) Then
                    '//--------------------------------------------------------------------Enumerate through IFC Entity References
                    Dim referencedTableRowGroup As New Dictionary(Of Table, DCQuery.RowCollection)
                    Dim referencedTableGroup As DCQuery.RowCollection = Nothing
                    For Each iteratorRow As DataModel.Row In vReferences
                        If Not referencedTableRowGroup.TryGetValue(iteratorRow.Table, referencedTableGroup) Then
                            referencedTableGroup = New DCQuery.RowCollection()
                            referencedTableRowGroup.Add(iteratorRow.Table, referencedTableGroup)
                        End If
                        referencedTableGroup.Add(iteratorRow)
                    Next
                    If referencedTableRowGroup.Count > 1 Then Application.ReportWarning(String.Format("Instance #{0} has multiple references, only the first reference will be considered.", vGUID))
                    '//Enumerate Refeferenced Items
                    Dim externalTable As Table
                    ' Each bucket is checked on its own, but the members added to its group are
                    ' the row's whole vReferences collection, not only the bucket's rows.
                    For Each trgItem As KeyValuePair(Of Table, DCQuery.RowCollection) In referencedTableRowGroup
                        '//----------------------------------------------------------------Select Table
                        externalTable = trgItem.Key
                        ' The entity classification must match this table as container and the
                        ' referenced table as related entity; when none does, the bucket is
                        ' skipped with a warning and gets no group.
                        If Not Me.TryGetEntityClassification(iteratorTable, externalTable, attributeLocationClassification, catAttributeIdentity) Then
                            Application.ReportWarning(String.Format("Entity classifications divergence between table {0} and table {1}. The row is going to be discarded.", _
                                                                    iteratorTable.Name, _
                                                                    externalTable.Name))
                            Continue For
                        End If
                        ' The group term is the row's Name; "UNNAMED" in any casing, with blanks
                        ' trimmed, counts as empty.
                        att = String.Empty
                        If Not nameColumn Is Nothing AndAlso tableRow.Helper.TryGetString(nameColumn, att) Then
                            If att.ToUpper().Trim() = "UNNAMED" Then
                                att = String.Empty
                            End If
                        End If
                        ' Without a usable name, the Referenced Entity text is used, and a blank
                        ' result gives "Undefined"; e.g. Name "unnamed " with an empty reference
                        ' gives "Undefined". With no Referenced Entity column the term stays
                        ' empty.
                        If String.IsNullOrEmpty(att) AndAlso Not referenceColumn Is Nothing Then
                            tableRow.Helper.TryGetString(referenceColumn, att)
                            If String.IsNullOrWhiteSpace(att) Then att = "Undefined"
                        End If
                        ' Narrows the entity classification to the child whose label or original
                        ' value equals the term, adding a child when needed; the two tables'
                        ' source identity names go only into a new child's description.
                        groupClassification = Me.GetGroupClassification(catAttributeIdentity, att, iteratorTable.SourceIdentity.Name, externalTable.SourceIdentity.Name, o)
                        ' Added once for each bucket that passes the classification check, each
                        ' time named by the row's GUID.
                        Dim attGroup As DataModel.ManualRowGroup = CType(o.Groups.Add(vGUID, RowGroupType.ManualGroup, groupClassification), DataModel.ManualRowGroup)
                        attGroup.AddRows(vReferences)
                        '//------------------------------------------------------------Create Row Group Parent Attribute
                        For Each iteratorColumn As DataModel.ColumnBase In iteratorTable.Columns
                            ' The GUID and Name columns are not copied onto the group, and neither
                            ' are columns that AreNotConnected reports against the Referenced
                            ' Entity column.
                            If iteratorColumn.Identities.Contains(Me.ColumnGUID) OrElse _
                               iteratorColumn Is nameColumn Then Continue For
                            If AreNotConnected(iteratorColumn, referenceColumn) Then Continue For
                            '//------------------------------------------------------------Create Row Group Parent Numerical Properties
                            '//------------------------------------------------------------Create Column for Row Group
                            If TrySelectFromMainClassification(iteratorColumn, parentAttributeIdentity) Then
                                '//----------------------------------------------------------Check if Measure
                                If attGroup.GroupProperties.TrySetValue(parentAttributeIdentity, tableRow.Cells(iteratorColumn).Value) = False Then
                                    ' TrySetValue returning False leads to a new property shaped
                                    ' like the source column, a measure with its unit or else its
                                    ' column type, keeping the column's aggregation; the value is
                                    ' then set again.
                                    If iteratorColumn.ColumnType = DataModel.Columns.ColumnType.MeasureValue Then
                                        attGroup.GroupProperties.Add(parentAttributeIdentity, _
                                                                     CType(iteratorColumn, DataModel.Columns.MeasureValueColumnBase).Unit, _
                                                                     iteratorColumn.AggregationType)
                                    Else
                                        attGroup.GroupProperties.Add(parentAttributeIdentity, iteratorColumn.ColumnType, iteratorColumn.AggregationType)
                                    End If
                                    ' This second set reads the cell through the mapped identity's
                                    ' key rather than through the source column.
                                    attGroup.GroupProperties.TrySetValue(parentAttributeIdentity, tableRow.Cells(parentAttributeIdentity.Key).Value)
                                End If
                            ElseIf iteratorColumn.ColumnType = DataModel.Columns.ColumnType.Double _
                               AndAlso iteratorColumn.AggregationType = DataCube.AggregationType.Single Then
                                ' Columns with no main classification identity are copied only
                                ' when they are single-aggregation doubles, under their own source
                                ' identity.
                                attGroup.GroupProperties.Add(iteratorColumn.SourceIdentity, iteratorColumn.ColumnType, iteratorColumn.AggregationType)
                                attGroup.GroupProperties.TrySetValue(iteratorColumn.SourceIdentity, tableRow.Cells(iteratorColumn.SourceIdentity.Key).Value)
                            End If
                            '//------------------------------------------------------------Set References
                            referencedEntityColumn = iteratorTable.Columns(referencedEntityIdentity.Key)
                            ' Checked for every copied column: when the row holds a non-empty
                            ' spatial container reference list, that list is set as the group's
                            ' IFC Product Name property.
                            If Not referencedEntityColumn Is Nothing _
                               AndAlso tableRow.Helper.TryGetReferenceValueList(referencedEntityColumn, vReferenceValueList) _
                               AndAlso vReferenceValueList.Count > 0 Then
                                '//Flat model
                                attGroup.GroupProperties.TrySetValue(aggregationSourceIdentity, vReferenceValueList)
                            End If
                        Next
                    Next
                End If
            Next
        Next
    End Sub
#End Region

#Region "Categorization Implementation"
    ''' <summary>
    ''' Depth-first search from y: a node matches when its IFC.IfcCategoryName metadata is one of
    ''' o's identities and its IFC.IfcRelatedCategoryName is one of x's. A node is checked before
    ''' its children, and children are checked in order. The first match goes into z; when nothing
    ''' matches the result is False and z is left untouched.
    ''' </summary>
    Private Function TryGetEntityClassification(ByVal o As Table, ByVal x As Table, ByVal y As Identification.ClassificationBase, ByRef z As Identification.ClassificationBase) As Boolean
        '//-----------------------------------------------------------------------Common Members
        Dim sourceEntityName As String = String.Empty
        Dim targetEntityName As String = String.Empty
        Dim tableFound As Boolean = False
        '//-----------------------------------------------------------------------Check Table Headers
        If y.Metadata.TryGetValue("IFC.IfcCategoryName", sourceEntityName) AndAlso o.Identities.Contains(sourceEntityName) _
           AndAlso y.Metadata.TryGetValue("IFC.IfcRelatedCategoryName", targetEntityName) AndAlso x.Identities.Contains(targetEntityName) Then
            z = y
            Return True
        End If
        ' A failing node without children ends that branch with False.
        If y.HasChildren Then
            For Each iterator As Identification.ClassificationBase In y.Children
                If Me.TryGetEntityClassification(o, x, iterator, z) = True Then
                    tableFound = True
                    Exit For
                End If
            Next
        End If
        Return tableFound
    End Function
    ''' <summary>
    ''' Compares the term case-insensitively by upper-casing both sides, first with the parent's
    ''' Original Value and IFC.Label metadata, then with each direct child's; grandchildren are not
    ''' searched. E.g. the term "Wall" against a child labelled "WALL" returns that child.
    ''' </summary>
    Private Function GetGroupClassification(ByVal vParentClassification As Identification.ClassificationBase, ByVal vClassificationTerm As String, ByVal vParentEntityName As String, ByVal vChildEntityName As String, ByVal o As Model) As Identification.ClassificationBase
        Dim vClassification As Identification.ClassificationBase
        Dim classificationTerm As String = String.Empty
        ' A parent without children is returned as is, so below a leaf no term is compared and no
        ' child is added.
        If Not vParentClassification.HasChildren Then Return vParentClassification
        '//Check the parent classification itself
        If vParentClassification.Metadata.TryGetValue("Original Value", classificationTerm) AndAlso vClassificationTerm.ToUpper() = classificationTerm.ToUpper() Then
            Return vParentClassification
        End If
        If vParentClassification.Metadata.TryGetValue("IFC.Label", classificationTerm) AndAlso vClassificationTerm.ToUpper() = classificationTerm.ToUpper() Then
            Return vParentClassification
        End If
        If vParentClassification.HasChildren Then
            For Each iteratorClassification As Identification.ClassificationBase In vParentClassification.Children
                If iteratorClassification.Metadata.TryGetValue("Original Value", classificationTerm) AndAlso vClassificationTerm.ToUpper() = classificationTerm.ToUpper() Then
                    Return iteratorClassification
                End If
                If iteratorClassification.Metadata.TryGetValue("IFC.Label", classificationTerm) AndAlso vClassificationTerm.ToUpper() = classificationTerm.ToUpper() Then
                    Return iteratorClassification
                End If
            Next
        End If
        '//Add a new group for this classification
        Dim predefinedKey As String = IFCClassifications.GetGroupCategoryPredefinedKey(vParentClassification.SourceKey, vClassificationTerm.ToUpper)
        ' With no match, a new child is added under the parent, keyed from the parent's source key
        ' and the upper-cased term. Its description names the child entity, the upper-cased term
        ' and the parent entity.
        vClassification = o.Cube.Classifications.Add(predefinedKey, _
                                                     vClassificationTerm, _
                                                     String.Format("Classification of entity instances {0} attribute by its {2} with respect to their container {1}", vChildEntityName, vParentEntityName, vClassificationTerm.ToUpper), _
                                                     IFCIdentities.GetIAIIdenitificationSource(o), _
                                                     CType(vParentClassification, Identification.SemanticClassification))
        ' The new child stores the upper-cased term under Label.
        vClassification.Metadata.SetItem("Label", vClassificationTerm.ToUpper)
        Return vClassification
    End Function

#End Region

End Class
