' Adds IFC2x3 jump columns, which let a row reach the objects on the far side of a relationship
' entity directly, without going through the relationship row. AddJumpColumns first maps each
' relationship table present in the model to the keys of its relating and related attributes.
' Then, for each "entity|attribute" entry, it adds a Jump column to every table belonging to that
' entity or its inheritance hierarchy. GetRelatedRowsByAttribute fills one cell per row. It
' follows the row's references into relationship rows and reads the attribute that points away
' from the row's own table. Nothing runs when the rule filter turns off the Jump rule.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.Libraries.DC

Namespace simplebim.Developer.Core.Libraries.IFC2x3

Public Class Jump

    Private Sub New()
        ' This class cannot be instantiated.
    End Sub

    Public Shared Sub AddJumpColumns(ByVal model As Model)

        ' Skips all work when the Jump rule is filtered out.
        If Not RuleFilter.ShouldExecuteRule(RuleFilter.Identification.Jump) Then Return

        ' ######################
        ' ## Add jump attributes as new columns
        ' ######################

        ' Jump classification
        Dim jumpClassification As SemanticClassification = DC.Classifications.GetClassificationIdentity(ApplicationIdentifier.JUMPS, model)
        ' JUMPS marks each new column and JUMP_BASE marks the attribute column it is derived from,
        ' so both ends can be found by classification.
        Dim jumpBaseClassification As SemanticClassification = DC.Classifications.GetClassificationIdentity(ApplicationIdentifier.JUMP_BASE, model)
        ' Pairs of relating and related entity with corresponding relating/related attribute on the other entity
        Dim relFromEntityAttributeDictionary As Dictionary(Of String, String) = Tables.GetRelAttributeDictionary
        ' Relating/Related dictionary
        Dim relatingDictionary As Dictionary(Of String, String) = Tables.GetRelRelatingDictionary
        ' Keyed by table key so GetRelatedRowsByAttribute can look up a row's table directly.
        ' Relationship entities with no table in the model are left out, and Add throws if two
        ' entries resolve to the same table key.
        Dim relatingTables As New Dictionary(Of TableKey, String)
        For Each dictionaryRecord In relatingDictionary
            Dim relTable As Table = model.Tables(Identities.GetEntityIdentityKey(dictionaryRecord.Key))
            If relTable IsNot Nothing Then
                relatingTables.Add(relTable.Key, Identities.GetEntityIdentityKey(dictionaryRecord.Value))
            End If
        Next dictionaryRecord
        ' Built the same way for the related side; one relationship table may appear in both maps.
        Dim relatedDictionary As Dictionary(Of String, String) = Tables.GetRelRelatedDictionary
        Dim relatedTables As New Dictionary(Of TableKey, String)
        For Each dictionaryRecord In relatedDictionary
            Dim relTable As Table = model.Tables(Identities.GetEntityIdentityKey(dictionaryRecord.Key))
            If relTable IsNot Nothing Then
                relatedTables.Add(relTable.Key, Identities.GetEntityIdentityKey(dictionaryRecord.Value))
            End If
        Next dictionaryRecord


        For Each attributeEntry In relFromEntityAttributeDictionary

            Dim relTable As String
            Dim relAttr As String
            ' Keys have the form entity|attribute, so "A|B" gives relTable "A" and relAttr "B". A
            ' key without the separator makes the index 1 access throw.
            Dim relAttributeString() As String = attributeEntry.Key.Split("|")
            relTable = relAttributeString(0)
            relAttr = relAttributeString(1)

            Dim jumpIdentity As SemanticIdentity = Identities.GetJumpAttributeIdentity(relTable, relAttr, attributeEntry.Value, model)

            Dim inheritanceHierarchyIdentifier As ClassificationKey
            ' A table qualifies through either the hierarchy classification or the entity
            ' identity. Each is tested only when registered in the cube, because otherwise its
            ' identifier variable is never assigned.
            Dim inheritanceHierarchyKey As String = Classifications.GetInheritanceHierarchyKey(relTable)
            Dim hasInheritanceHierarchy As Boolean
            If model.Cube.Classifications.Contains(inheritanceHierarchyKey) Then
                inheritanceHierarchyIdentifier = model.Cube.Classifications(inheritanceHierarchyKey).Key
                hasInheritanceHierarchy = True
            Else
                hasInheritanceHierarchy = False
            End If

            Dim entitysIdentityIdentifier As IdentityKey
            Dim entitysIdentityKey As String = Identities.GetEntityIdentityKey(relTable)
            Dim hasEntitysIdentity As Boolean
            If model.Cube.Identities.Contains(entitysIdentityKey) Then
                entitysIdentityIdentifier = model.Cube.Identities(entitysIdentityKey).Key
                hasEntitysIdentity = True
            Else
                hasEntitysIdentity = False
            End If

            For Each funcTable In model.Tables

                Dim isTable As Boolean = False
                If hasInheritanceHierarchy Then
                    If funcTable.Classifications.Contains(inheritanceHierarchyIdentifier) Then
                        isTable = True
                    End If
                End If
                If hasEntitysIdentity Then
                    If funcTable.Identities.Contains(entitysIdentityIdentifier) Then
                        isTable = True
                    End If
                End If

                If isTable Then

                    ' A table that already has this jump column is left unchanged, so repeated
                    ' matches never add it twice.
                    If Not funcTable.Columns.Contains(jumpIdentity.Key) Then

                        ' Set relAttributeBaseEntityName as attribute of the inverse classification
                        Dim relAttributeItemName As String = Identities.GetAttributeIdentityKey(relTable, relAttr)
                        ' The table must already hold the relAttr column. Its references to
                        ' relationship rows are the starting point for every cell in the new
                        ' column.
                        Dim relAttributeItemColumn As ColumnBase = funcTable.Columns(relAttributeItemName)
                        relAttributeItemColumn.Classifications.Add(jumpBaseClassification)
                        ' Detail aggregation fits cells that hold a list of references, which is
                        ' what every row receives below.
                        Dim jumpColumn As ColumnBase = funcTable.Columns.Add(jumpIdentity, Columns.ColumnType.Jump, DataCube.AggregationType.Detail)
                        jumpColumn.Classifications.Add(jumpClassification)

                        ' Fill the column
                        Dim referenceValueList As New ReferenceValueList
                        ' Every row gets a cell, even an empty list when nothing is found.
                        For Each funcRow As Row In funcTable.Rows
                            referenceValueList = GetRelatedRowsByAttribute(model, funcTable, relAttributeItemColumn, funcRow, relatingTables, relatedTables)
                            funcRow.Cells.Add(jumpColumn.Key, referenceValueList)
                        Next

                    End If

                End If

            Next

        Next attributeEntry


    End Sub

    ''' <summary>
    ''' Collects, for one row, the references reached by crossing each relationship row that the
    ''' row's attribute points to. The maps go from a relationship table to the column key of its
    ''' relating or related attribute. References that cannot be resolved are skipped, and tables
    ''' missing from a map produce a warning instead of an error.
    ''' </summary>
    Private Shared Function GetRelatedRowsByAttribute(ByVal model As Model, ByVal funcTable As Table, ByVal relAttributeItemColumn As ColumnBase, ByVal funcRow As Row, ByVal relatingDictionary As Dictionary(Of TableKey, String), ByVal relatedDictionary As Dictionary(Of TableKey, String)) As ReferenceValueList

        ' Init a new reference value list
        Dim result As New ReferenceValueList

        ' Query all relating rows by this attribute
        Dim relRows As ReferenceValueList = Nothing
        ' A row without a reference list in the attribute column returns an empty list.
        If funcRow.Helper.TryGetReferenceValueList(relAttributeItemColumn, relRows) Then
            For Each relRow As ReferenceValue In relRows
                ' 1. Get the relating rowOfTheRelatingTable in the model, where relRow refers to
                Dim relRowOfTheRelatingTable As Row = model.Helper.GetTableRow(relRow)
                ' References that resolve to no row are skipped without a warning.
                If relRowOfTheRelatingTable IsNot Nothing Then
                    ' 2. ... check if the table of this row is in the relatingDictionary
                    If relatingDictionary.ContainsKey(relRowOfTheRelatingTable.Table.Key) Then
                        ' ... this is relating entity we are looking for, now get the attribute refering to the relating table
                        Dim relatingAttributeKey As String = relatingDictionary(relRowOfTheRelatingTable.Table.Key)
                        ' 3. Get the relating column and value and proceed
                        Dim relatingReferenceValue As ReferenceValue = Nothing
                        If relRowOfTheRelatingTable.Helper.TryGetReferenceValue(relatingAttributeKey, relatingReferenceValue) Then
                            ' Check if this value points to funcTable (because multiple relating attributes are possible)
                            If relatingReferenceValue.TableKey <> funcTable.Key Then
                                result.Add(relatingReferenceValue)
                            Else
                                ' Loop only if this table is in the relatedDictionary
                                If relatedDictionary.ContainsKey(relRowOfTheRelatingTable.Table.Key) Then
                                    Dim relatedAttributeKey As String = relatedDictionary(relRowOfTheRelatingTable.Table.Key)
                                    ' 4. Get the related column
                                    Dim relatedAttributeColumn As ColumnBase = relRowOfTheRelatingTable.Table.Columns(relatedAttributeKey)
                                    ' A Summary related column holds a single reference. Any other
                                    ' aggregation holds a list, whose entries are merged in.
                                    If relatedAttributeColumn.AggregationType = DataCube.AggregationType.Summary Then
                                        If relRowOfTheRelatingTable.Helper.TryGetReferenceValue(relatedAttributeColumn, relatingReferenceValue) Then
                                            result.Add(relatingReferenceValue)
                                        End If
                                    Else
                                        ' 4. Loop the reference value list
                                        Dim relatedReferenceValueList As ReferenceValueList = Nothing
                                        If relRowOfTheRelatingTable.Helper.TryGetReferenceValueList(relatedAttributeColumn, relatedReferenceValueList) Then
                                            ' 5. Add the value
                                            result.Merge(relatedReferenceValueList)
                                        End If
                                    End If
                                Else
                                    ' Warns and moves on to the next reference, adding nothing for
                                    ' this relationship row.
                                    Application.ReportWarning("Table missing from relatedDictionay: " + relRowOfTheRelatingTable.Table.Name)
                                End If
                            End If
                        End If
                    Else
                        ' A relationship row whose table has no relating entry contributes nothing
                        ' beyond this warning.
                        Application.ReportWarning("Table missing from relatingDictionay: " + relRowOfTheRelatingTable.Table.Name)
                    End If
                End If
            Next
        End If

        Return result

    End Function

End Class

End Namespace
