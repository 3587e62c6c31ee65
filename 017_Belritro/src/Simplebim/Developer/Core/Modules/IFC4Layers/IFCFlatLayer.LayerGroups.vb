' Turns each row of a building-storey table into manual row groups that hold the rows it
' references, with one group for each referenced table whose link to the storey table is described
' by a jump relation classification. CreateFlatLayerGroups drives the work by walking the storey
' tables and their rows. For each referenced table it calls TryGetSpringBoardClassification to
' find the jump classification joining the two tables. It then calls
' GetGroupCategoryReferenceClassification to pick or create the role-specific classification under
' it. Column values and storey references of the storey row are then copied onto the group as
' group properties, and the storey table's group category has ContainsUniqueRows switched off
' while its groups are filled.
Imports Belritro.Simplebim.Developer.Core.Libraries
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.Simplebim.Developer.Core.Common
Imports Belritro.Simplebim.Developer.Core.Data
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.Legacy
Imports Belritro.Simplebim.Developer.Core.DataCube.Layers
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.Units
Imports Belritro.Simplebim.Developer.Core.Modules.IFC4Layers.Functions
Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Core.Progress

Namespace Simplebim.Developer.Core.Modules.IFC4Layers

    Partial Public NotInheritable Class IFCFlatLayer
        Implements ILayerModule
        Implements IWithProgressReporting
        Implements IWithModuleConfiguration

#Region " Private Members "

        ''' <summary>
        ''' Identity of the column that supplies each storey row's group name; it is read with
        ''' TryGetString for every storey row, and columns carrying it are left out when values are
        ''' copied to group properties.
        ''' </summary>
        Private nameIdentity As IdentityBase

#End Region


#Region " Layer structure "

        ''' <summary>
        ''' Creates row groups for the rows of the storey tables in the data model.
        ''' </summary>
        ''' <param name="dataModel"></param>
        Private Sub CreateFlatLayerGroups(ByVal dataModel As Model)

            'classifications
            Dim ifcStoreyInheritanceClassification As ClassificationBase = Nothing
            Dim rowGroupCategoryClassification As ClassificationBase = Nothing
            Dim springBoardClassification As ClassificationBase = Nothing
            Dim springBoardGroupClassification As ClassificationBase
            Dim groupCategoryClassification As ClassificationBase

            'group name
            Dim groupName As String = String.Empty

            'group owner
            Dim rowGroup As ManualRowGroup

            'role of the row group
            Dim rowRoleKey As String = String.Empty

            'columns and related variables
            Dim nameColumn As ColumnBase
            Dim referenceColumn As ColumnBase
            Dim foreignKeyColumn As ColumnBase = Nothing
            Dim springBoardReferenceColumn As ColumnBase = Nothing

            'jump table group category
            Dim groupCategory As RowGroupCategory

            'referenced rows of a springboard row
            Dim springBoardTableRows As RowCollection

            'referenced rows of a springboard row in one table
            Dim storeyJumpTableRows As RowCollection = Nothing

            'table of the referenced rows
            Dim springBoardTable As Table

            'variable to cache searched semantic identifications
            Dim columnIdentity As SemanticIdentity = Nothing

            'springboard classifications by table
            Dim springBoardColumnsDictionary As Dictionary(Of Table, ClassificationBase)

            'storey references of a springboard row
            Dim referencedList As ReferenceValueList = Nothing

            'jump names
            Dim springBoardAggregationName As String = Nothing
            Dim springBoardForeignKeyName As String = Nothing
            Dim springBoardForeignKeyAttributeName As String = String.Empty
            Dim springBoardForeignKeyAttributeIfc2x3Name As String = String.Empty
            Dim foreignKeyTypeString As String = String.Empty
            Dim springBoardStoreyKey As String = Nothing
            Dim springBoardStoreyIfc2x3Key As String = Nothing

            'identity of the storey reference in the flat layer
            Dim flatLayerIdentity As IdentityBase = Nothing

            ' Only tables carrying this storey inheritance classification are treated as layer
            ' tables in the loop below.
            ifcStoreyInheritanceClassification = dataModel.Cube.Classifications(IFC4.Classifications.GetInheritanceHierarchyKey(strIfcBuildingStoreyKey))

            'add classifications that are created as the cube's property
            DC.Classifications.AddGroupCategoryClassification(dataModel)
            ' Root of the jump relation classifications; TryGetSpringBoardClassification searches
            ' it and its descendants for the one that joins a storey table to a referenced table.
            rowGroupCategoryClassification = IFC4.Classifications.AddToGroupCategoryClassification(dataModel)

            foreignKeyTypeString = strGroupRoleColumnName
            ' Key of the aggregation jump column, which is preferred as the source of referenced
            ' rows; springBoardForeignKeyName is the fallback for tables that lack it.
            springBoardAggregationName = IFC4.Identities.GetJumpAttributeIdentityKey(strJumpEntityName, strJumpAttributeName)
            springBoardStoreyKey = IFC4.Identities.GetJumpAttributeIdentityKey(strStoreyJumpEntityName, strStoreyJumpAttributeName)
            springBoardForeignKeyAttributeName = strSpringBoardForeignKeyAttribute
            springBoardForeignKeyName = strSpringBoardForeignKeyName
            ' The IFC2x3 forms serve the fallback column path; if a lookup fails, the variable
            ' keeps its initial value.
            IFC4.Identities.TryGetIFC2x3Key(springBoardStoreyKey, springBoardStoreyIfc2x3Key)
            IFC4.Identities.TryGetIFC2x3Key(springBoardForeignKeyAttributeName, springBoardForeignKeyAttributeIfc2x3Name)
            ' Identity under which the storey references of a storey row are stored on its groups
            ' as a reference list property.
            flatLayerIdentity = IFC4.Identities.GetFlatAttributeIdentity(strStoreyJumpAttributeName, dataModel.Cube)

            'cycle through tables in the model. Layers are defined in tables one by one
            For Each layerTable As Table In dataModel.Tables
                ' Empty tables are skipped because they can produce no groups.
                If layerTable.Rows.Count > 0 AndAlso layerTable.Classifications.Contains(ifcStoreyInheritanceClassification) Then

                    'springboard classifications for the referenced tables
                    springBoardColumnsDictionary = New Dictionary(Of Table, ClassificationBase)

                    ' The column choice decides where members and roles come from: with the
                    ' aggregation column present, the IFC4 foreign key attribute column supplies
                    ' the role fallback; without it, the foreign key name column and its IFC2x3
                    ' attribute column are used, and referenceColumn is checked for Nothing before
                    ' use.
                    nameColumn = layerTable.Columns(springBoardAggregationName)
                    If nameColumn Is Nothing Then
                        nameColumn = layerTable.Columns(springBoardForeignKeyName)
                        referenceColumn = layerTable.Columns(springBoardForeignKeyAttributeIfc2x3Name)
                    Else
                        'preferred column for naming
                        referenceColumn = layerTable.Columns(springBoardForeignKeyAttributeName)
                    End If
                    ' Reset for each table so that a foreign key column found in a previous table
                    ' cannot carry over when this table has none.
                    foreignKeyColumn = Nothing
                    layerTable.TryGetColumnByName(foreignKeyTypeString, foreignKeyColumn)

                    ' One group category is chosen per storey table, taken from the first
                    ' referenced table that has a springboard classification; resetting here lets
                    ' each storey table pick its own.
                    groupCategory = Nothing

                    For Each springBoardRow As Row In layerTable.Rows

                        'springboard row key in group name
                        If Not springBoardRow.Helper.TryGetString(nameIdentity, groupName) Then
                            ' Rows without a readable name still get groups, named with an empty
                            ' string.
                            groupName = String.Empty
                        End If

                        ' A fresh collection for each storey row, so rows referenced by earlier
                        ' storey rows are not mixed in.
                        springBoardTableRows = New RowCollection

                        ' Storey rows whose name column yields no referenced rows produce no
                        ' groups.
                        If springBoardRow.Helper.TryGetReferencedRows(nameColumn, springBoardTableRows) Then

                            ' Referenced rows are split by their owning table, because each table
                            ' gets its own group and classification. Example: a storey referencing
                            ' 3 wall rows and 2 slab rows yields two entries, holding 3 and 2
                            ' rows.
                            Dim flatLayerJumpTableRowGroupStorage As New Dictionary(Of Table, RowCollection)

                            For Each springBoardTableRow As Row In springBoardTableRows

                                ' collect referenced rows by their table
                                If Not flatLayerJumpTableRowGroupStorage.TryGetValue(springBoardTableRow.Table, storeyJumpTableRows) Then
                                    storeyJumpTableRows = New RowCollection 'one row collection for each table
                                    flatLayerJumpTableRowGroupStorage.Add(springBoardTableRow.Table, storeyJumpTableRows)
                                End If

                                storeyJumpTableRows.Add(springBoardTableRow)
                            Next

                            ' More than one table means the same storey name will produce several
                            ' groups, one per table, hence the warning.
                            If flatLayerJumpTableRowGroupStorage.Count > 1 Then
                                'fragmented storey groups in layer
                                Application.ReportWarning($"Fragmented storey group ['{groupName}'] - it has rows in more than one table.")
                            End If

                            For Each springBoardClassificationEntry As KeyValuePair(Of Table, RowCollection) In flatLayerJumpTableRowGroupStorage

                                springBoardTable = springBoardClassificationEntry.Key
                                ' Reset for each table entry, since a failed lookup may leave the
                                ' variable as it was for the previous entry.
                                springBoardClassification = Nothing

                                ' The dictionary caches one lookup per referenced table for the
                                ' current storey table, failures included as Nothing; a cached
                                ' Nothing makes TryGetValue succeed with Nothing, so the
                                ' information message is reported once and the table is skipped on
                                ' later rows.
                                If Not springBoardColumnsDictionary.TryGetValue(springBoardTable, springBoardClassification) Then
                                    'table is not yet in the springboard dictionary, add it
                                    If Not TryGetSpringBoardClassification(layerTable, springBoardTable, rowGroupCategoryClassification, springBoardClassification) Then
                                        Application.ReportInformation($"'{layerTable.Name}' table does not contain jump column to '{springBoardTable.Name}' table. No layer should be produced for these tables.")
                                        'do not jump 
                                        springBoardColumnsDictionary.Add(springBoardTable, Nothing)
                                    Else
                                        springBoardColumnsDictionary.Add(springBoardTable, springBoardClassification)
                                    End If
                                End If

                                'no groups to be created if no springboard classification is associated with the springboard table
                                If springBoardClassification IsNot Nothing Then

                                    ' Unique-row checking is turned off while groups are filled,
                                    ' because the same row can land in more than one group; it is
                                    ' turned back on after all rows of this storey table are
                                    ' processed.
                                    If groupCategory Is Nothing Then
                                        groupCategoryClassification = dataModel.Cube.Classifications(IFC4.Classifications.GetGroupCategoryInstanceKey(springBoardTable.SourceIdentity.Name))
                                        groupCategory = dataModel.GroupCategories(groupCategoryClassification)
                                        groupCategory.ContainsUniqueRows = False 'group may have duplicate rows in two or more groups
                                    End If

                                    ' Role resolution order: the foreign key column value, unless
                                    ' it equals the unknown code ignoring case; then the reference
                                    ' column value; then the space key when that value is blank.
                                    ' With no reference column and no usable foreign key value, an
                                    ' empty role is passed on.
                                    rowRoleKey = String.Empty

                                    'group class code as exists in the foreign key column in the springboard table row
                                    If foreignKeyColumn IsNot Nothing AndAlso springBoardRow.Helper.TryGetString(foreignKeyColumn, rowRoleKey) AndAlso rowRoleKey.Equals(strUnknownCode, StringComparison.OrdinalIgnoreCase) Then
                                        'there is a code in the column that is unknown, use class code from superior class
                                        rowRoleKey = String.Empty
                                    End If

                                    If String.IsNullOrEmpty(rowRoleKey) AndAlso referenceColumn IsNot Nothing Then
                                        'try to get IFC class from reference column if any
                                        springBoardRow.Helper.TryGetString(referenceColumn, rowRoleKey)
                                        If String.IsNullOrWhiteSpace(rowRoleKey) Then
                                            rowRoleKey = strIfcSpaceKey
                                        End If
                                    End If

                                    ' class code in rowRoleKey is used to determine class of the storey group in context of springboard table
                                    springBoardGroupClassification = GetGroupCategoryReferenceClassification(springBoardClassification, rowRoleKey, layerTable.SourceIdentity.Name, springBoardTable.SourceIdentity.Name, dataModel)

                                    'create group for the springboard group code or use the group if it exists
                                    rowGroup = CType(dataModel.Groups.Add(groupName, RowGroupType.ManualRowGroup, springBoardGroupClassification), ManualRowGroup)

                                    'add referenced rows to the group
                                    rowGroup.AddRows(springBoardClassificationEntry.Value)

                                    'group properties by their identity name
                                    Dim GroupPropertyIdentities As New Dictionary(Of String, RowGroupProperty)
                                    ' Existing group properties that carry the aggregation
                                    ' metadata are indexed by their name-identity metadata value,
                                    ' so summed string columns below can find them by column name;
                                    ' on duplicate names, the first property found wins.
                                    Dim GroupPropertyIdentity As String = String.Empty
                                    For Each FlatGroupProperty As RowGroupProperty In rowGroup.GroupProperties
                                        If FlatGroupProperty.Definition.Identity.Metadata.Contains(strIDAggPsh) Then
                                            If FlatGroupProperty.Definition.Identity.Metadata.TryGetValue(strNMIdntty, GroupPropertyIdentity) Then
                                                If Not GroupPropertyIdentities.ContainsKey(GroupPropertyIdentity) Then
                                                    GroupPropertyIdentities.Add(GroupPropertyIdentity, FlatGroupProperty)
                                                End If
                                            End If
                                        End If
                                    Next

                                    ' copy column values from springboard row to the group 
                                    For Each column As ColumnBase In layerTable.Columns
                                        ' The name column and the two role columns are not copied,
                                        ' since they already supply the group's name and
                                        ' classification.
                                        If Not column.Identities.Contains(nameIdentity) _
                                            AndAlso Not (column = foreignKeyColumn) _
                                            AndAlso Not (column = referenceColumn) Then

                                            columnIdentity = Nothing
                                            ' The IFC4 flat identity is tried first, then IFC2x3;
                                            ' columnIdentity is reset just above, so a previous
                                            ' column's identity cannot leak into this one.
                                            If Not TryGetFlatIdentity(column, IfcVersion.Ifc4IV, columnIdentity) Then
                                                'if no identity, try IFC2x3
                                                TryGetFlatIdentity(column, IfcVersion.Ifc2x3TC1, columnIdentity)
                                            End If
                                            If columnIdentity IsNot Nothing Then
                                                'there is identification for adding a column to the group
                                                If Not rowGroup.GroupProperties.TrySetValue(columnIdentity, springBoardRow.Cells(column).Value) Then
                                                    ' Reaching here means TrySetValue found no such
                                                    ' property; measure columns add it with their unit,
                                                    ' others with their column type, both keeping the
                                                    ' column's aggregation type.
                                                    If column.ColumnType = ColumnType.MeasureValue Then
                                                        rowGroup.GroupProperties.Add(columnIdentity, CType(column, MeasureValueColumnBase).Unit, column.AggregationType)
                                                    Else
                                                        'group property
                                                        rowGroup.GroupProperties.Add(columnIdentity, column.ColumnType, column.AggregationType)
                                                    End If
                                                    ' The value is set again once the property exists,
                                                    ' this time reading the cell through the identity's
                                                    ' key.
                                                    rowGroup.GroupProperties.TrySetValue(columnIdentity, springBoardRow.Cells(columnIdentity.Key).Value)
                                                End If

                                            ElseIf column.ColumnType = ColumnType.String AndAlso column.AggregationType = AggregationType.Sum Then

                                                ' Columns without a flat identity are copied only
                                                ' when they are summed strings; they are matched by
                                                ' column name against the index built above, and
                                                ' otherwise added under their source identity.
                                                If GroupPropertyIdentities.ContainsKey(column.Name) Then
                                                    'there is the group property in the group
                                                    rowGroup.GroupProperties.TrySetValue(GroupPropertyIdentities(column.Name).Definition.Identity, springBoardRow.Cells(column.Key).Value)
                                                Else
                                                    'there is no text group property yet 
                                                    rowGroup.GroupProperties.Add(column.SourceIdentity, column.ColumnType, column.AggregationType)
                                                    rowGroup.GroupProperties.TrySetValue(column.SourceIdentity, springBoardRow.Cells(column.Key).Value)
                                                End If
                                            End If

                                            ' include a reference to the storey into the group
                                            springBoardReferenceColumn = layerTable.Columns(springBoardStoreyKey)
                                            ' The storey jump column is looked up by its key, and
                                            ' its reference list is stored on the group only when
                                            ' the storey row holds a non-empty list there.
                                            If springBoardReferenceColumn IsNot Nothing _
                                                AndAlso springBoardRow.Helper.TryGetReferenceValueList(springBoardReferenceColumn, referencedList) _
                                                AndAlso referencedList.Count > 0 Then
                                                rowGroup.GroupProperties.Add(flatLayerIdentity, ColumnType.Reference, AggregationType.List)
                                                rowGroup.GroupProperties.TrySetValue(flatLayerIdentity, referencedList)
                                            End If
                                        End If
                                    Next

                                End If
                            Next

                        End If

                    Next

                    ' Restores unique-row checking for this category once every storey row of the
                    ' table has been grouped.
                    If groupCategory IsNot Nothing Then
                        groupCategory.ContainsUniqueRows = True
                    End If

                End If
            Next
        End Sub

        ''' <summary>
        ''' Checks if the jump relation classification or one of its child classifications joins the two tables and returns it as the springboard classification.
        ''' </summary>
        ''' <param name="From"></param>
        ''' <param name="Foreign"></param>
        ''' <returns></returns>
        Private Function TryGetSpringBoardClassification(ByVal [From] As Table, ByVal Foreign As Table, ByVal JumpRelation As ClassificationBase, ByRef Springboard As ClassificationBase) As Boolean

            Dim Jump As Boolean

            Dim SpringboardKey As String = String.Empty
            Dim SpringboardColumnKey As String = String.Empty

            Dim Properties As MetadataReadonlyCollection = JumpRelation.GetInheritedMetadata

            ' A match needs the from key among the From table's identities and the to key among
            ' the Foreign table's identities; Springboard is written only on a match, so a failed
            ' search leaves the caller's value unchanged.
            If Properties.TryGetValue(strJumpFromColumnKey, SpringboardKey) AndAlso [From].Identities.Contains(SpringboardKey) _
                AndAlso Properties.TryGetValue(strJumpToColumnKey, SpringboardColumnKey) Then
                If Foreign.Identities.Contains(SpringboardColumnKey) Then
                    Springboard = JumpRelation
                    Jump = True
                    Return Jump
                End If
            End If

            ' Depth-first search over descendants in child order; the first matching
            ' classification wins and ends the recursion.
            If JumpRelation.HasChildren Then
                For Each child As ClassificationBase In JumpRelation.Children
                    If TryGetSpringBoardClassification([From], Foreign, child, Springboard) Then
                        Jump = True
                        Return Jump
                    End If
                Next
            End If

            Jump = False
            Return Jump
        End Function

        ''' <summary>
        ''' Picks the classification under the springboard classification that matches the group
        ''' role, and creates one when nothing matches.
        ''' </summary>
        Private Function GetGroupCategoryReferenceClassification(ByVal classification As ClassificationBase, ByVal roleKey As String, ByVal fromKey As String, ByVal reference As String, ByVal dataModel As Model) As ClassificationBase

            Dim ladder As ClassificationBase
            Dim classificationPredefinedKey As String
            Dim Key As String = String.Empty
            Dim roleClassification As SemanticClassification

            ' A springboard classification without children is used as it is, whatever the role.
            If Not classification.HasChildren Then
                ladder = classification
                Return ladder
            End If

            ' first attempt: the classification itself has the class code
            If classification.Metadata.TryGetValue(GroupCategoryMetadata.ClassificationKey, Key) AndAlso roleKey.ToUpper() = Key.ToUpper() Then
                ladder = classification
                Return ladder
            End If

            ' does the classification have a predefined class that is the group class
            If classification.Metadata.TryGetValue(PredefinedKey, Key) AndAlso roleKey.ToUpper() = Key.ToUpper() Then
                ladder = classification
                Return ladder
            End If

            ' Role comparisons upper-case both sides, so 'space' matches 'SPACE'. The
            ' classification itself is checked first on its classification key and then its
            ' predefined key; after that each direct child is checked on the same two keys, in
            ' child order. Deeper descendants are not searched.
            If classification.HasChildren Then
                For Each child As ClassificationBase In classification.Children
                    If child.Metadata.TryGetValue(GroupCategoryMetadata.ClassificationKey, Key) AndAlso roleKey.ToUpper() = Key.ToUpper() Then
                        ladder = child
                        Return ladder
                    End If
                    If child.Metadata.TryGetValue(PredefinedKey, Key) AndAlso roleKey.ToUpper() = Key.ToUpper() Then
                        ladder = child
                        Return ladder
                    End If
                Next
            End If

            ' No match was found, so a new semantic classification is added to the cube with the
            ' springboard classification passed as parent. Its key is built from the parent's
            ' source key and the upper-cased role, it is named with the role as given, and it is
            ' described with the referenced and storey table names.
            classificationPredefinedKey = IFC4.Classifications.GetGroupCategoryPredefinedKey(classification.SourceKey, roleKey.ToUpper())
            roleClassification = dataModel.Cube.Classifications.Add(classificationPredefinedKey, roleKey, $"Mapped BSI group role's name '{reference}' and relation '{fromKey}' to IFC group role '{roleKey.ToUpper()}'.", DC.Identities.GetBsiIdentificationSource(dataModel.Cube), CType(classification, SemanticClassification))
            ' The upper-cased role is stored under the same predefined key that the matching steps
            ' above compare against.
            roleClassification.Metadata.SetItem(PredefinedKey, roleKey.ToUpper())
            ladder = roleClassification

            Return ladder
        End Function

#End Region

    End Class

End Namespace
