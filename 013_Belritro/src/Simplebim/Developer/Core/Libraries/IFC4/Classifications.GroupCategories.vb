' Registers row group categories on a model, each keyed by a classification and given property
' columns resolved from identities or limited by a table filter. The classification helper adds
' three identities supplied by the caller, then extra flat attribute columns chosen by the
' classification's source key. The project helper adds five identities supplied by the caller plus
' a rowId column. AddToGroupCategoryClassification reflects over EntityKeys fields, registers a
' table-filtered category for each type classification it finds in the cube, and returns the
' cube's group category root.
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.DC
Imports Belritro.Simplebim.Developer.Core.Libraries.DC.Metadata
Imports Belritro.Simplebim.Developer.Core.Libraries.DC.Metadata.Builder
Imports Belritro.Simplebim.Developer.Core.Libraries.DC.Metadata.Categories
Imports SQColumnType = Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType

Namespace Simplebim.Developer.Core.Libraries.IFC4

Partial Public Class Classifications


#Region "RowGroup Categories Logic"

  ''' <summary>
  ''' Each call adds exactly one category. The three given identities always come first as List
  ''' columns, so column order is those three followed by the case-specific ones; a source key that
  ''' matches no Case ends up with only the three.
  ''' </summary>
  Private Shared Sub AddGroupCategoriesToClassifications(classification As Identification.ClassificationBase, model As DataModel.Model, firstIdentity As Identification.IdentityBase, secondIdentity As Identification.IdentityBase, thirdIdentity As Identification.IdentityBase)

    Dim rc As RowGroupCategory
    Dim identity As SemanticIdentity

    ' This stays Nothing unless TryGetTable finds the "Requirements" table, and only the
    ' COBIE-Requirements-Pm branch reads it.
    Dim tableProduct As Table = Nothing
    rc = model.GroupCategories.Add(classification)
    rc.Properties.Add(firstIdentity, SQColumnType.Mixed, AggregationType.List)
    rc.Properties.Add(secondIdentity, SQColumnType.Mixed, AggregationType.List)
    rc.Properties.Add(thirdIdentity, SQColumnType.Mixed, AggregationType.List)

    Select Case classification.SourceKey

      ' Each path below is resolved against model.Cube by GetFlatAttributeIdentity and added as a
      ' Mixed, List-aggregated column, in this order.
      Case "uniclass2015-Ss"
        identity = Identities.GetFlatAttributeIdentity("dataRowId", model.Cube)
        rc.Properties.Add(identity, SQColumnType.Mixed, AggregationType.List)

        identity = Identities.GetFlatAttributeIdentity("dictionaryEntries.dataRowId", model.Cube)
        rc.Properties.Add(identity, SQColumnType.Mixed, AggregationType.List)

        identity = Identities.GetFlatAttributeIdentity("dictionaryEntries.properties.name", model.Cube)
        rc.Properties.Add(identity, SQColumnType.Mixed, AggregationType.List)

        identity = Identities.GetFlatAttributeIdentity("dictionaryEntries.properties.Code_value", model.Cube)
        rc.Properties.Add(identity, SQColumnType.Mixed, AggregationType.List)

        identity = Identities.GetFlatAttributeIdentity("dictionaryEntries.properties.Code_propertySet", model.Cube)
        rc.Properties.Add(identity, SQColumnType.Mixed, AggregationType.List)

        identity = Identities.GetFlatAttributeIdentity("dictionaryEntries.properties.Code_unit", model.Cube)
        rc.Properties.Add(identity, SQColumnType.Mixed, AggregationType.List)

        identity = Identities.GetFlatAttributeIdentity("dictionaryEntries.properties.Code_datatype", model.Cube)
        rc.Properties.Add(identity, SQColumnType.Mixed, AggregationType.List)

        identity = Identities.GetFlatAttributeIdentity("dictionaryEntries.keyProperty.name", model.Cube)
        rc.Properties.Add(identity, SQColumnType.Mixed, AggregationType.List)

        identity = Identities.GetFlatAttributeIdentity("dictionaryEntries.keyProperty.value", model.Cube)
        rc.Properties.Add(identity, SQColumnType.Mixed, AggregationType.List)

      ' This case adds five columns. dataRowId comes last here, whereas the Ss case above adds it
      ' first.
      Case "uniclass2015-En"
        identity = Identities.GetFlatAttributeIdentity("dictionaryEntries.name", model.Cube)
        rc.Properties.Add(identity, SQColumnType.Mixed, AggregationType.List)

        identity = Identities.GetFlatAttributeIdentity("dictionaryEntries.descriptions", model.Cube)
        rc.Properties.Add(identity, SQColumnType.Mixed, AggregationType.List)

        identity = Identities.GetFlatAttributeIdentity("dictionaryEntries.properties.code", model.Cube)
        rc.Properties.Add(identity, SQColumnType.Mixed, AggregationType.List)

        identity = Identities.GetFlatAttributeIdentity("dictionaryEntries.properties.name", model.Cube)
        rc.Properties.Add(identity, SQColumnType.Mixed, AggregationType.List)

        identity = Identities.GetFlatAttributeIdentity("dictionaryEntries.dataRowId", model.Cube)
        rc.Properties.Add(identity, SQColumnType.Mixed, AggregationType.List)

      ' All five keys share the datatype column, which uses Single aggregation unlike every other
      ' column here. The two If blocks below add extras by key: "ISO_81346-2-RequiredMDR" gets
      ' datatype plus taskPackage.objectCode, while "COBIE-Requirements" gets only datatype.
      Case "COBIE-Requirements", "CobieIrOneZero-RequiredMDR", "ISO_81346-2-RequiredMDR", "ISO_81346-6-RequiredMDR", "COBIE-Requirements-Pm"
        identity = Identities.GetFlatAttributeIdentity("datatype", model.Cube)
        rc.Properties.Add(identity, SQColumnType.Mixed, AggregationType.Single)

        ' If the model has no "Requirements" table, the Pm category is still added but left
        ' without a table filter, and no error is raised.
        If classification.SourceKey = "COBIE-Requirements-Pm" AndAlso model.Tables.TryGetTable("Requirements", tableProduct) Then
          rc.AddTableFilter(tableProduct)
        End If

        If classification.SourceKey = "CobieIrOneZero-RequiredMDR" OrElse classification.SourceKey = "ISO_81346-2-RequiredMDR" OrElse classification.SourceKey = "ISO_81346-6-RequiredMDR" Then
          identity = Identities.GetFlatAttributeIdentity("taskPackage.objectCode", model.Cube)
          rc.Properties.Add(identity, SQColumnType.Mixed, AggregationType.List)
        End If

    End Select

  End Sub

  ''' <summary>
  ''' Adds one category whose columns are the five given identities as List columns, in argument
  ''' order, followed by rowId.
  ''' </summary>
  Private Shared Sub AddGroupCategoriesToProjects(classification As Identification.ClassificationBase, model As DataModel.Model, firstIdentity As Identification.IdentityBase, secondIdentity As Identification.IdentityBase, thirdIdentity As Identification.IdentityBase, fourthIdentity As Identification.IdentityBase, fifthIdentity As Identification.IdentityBase)
    'Project
    Dim rc = model.GroupCategories.Add(classification)
    rc.Properties.Add(firstIdentity, SQColumnType.Mixed, AggregationType.List)
    rc.Properties.Add(secondIdentity, SQColumnType.Mixed, AggregationType.List)
    rc.Properties.Add(thirdIdentity, SQColumnType.Mixed, AggregationType.List)
    rc.Properties.Add(fourthIdentity, SQColumnType.Mixed, AggregationType.List)
    rc.Properties.Add(fifthIdentity, SQColumnType.Mixed, AggregationType.List)

    'rowId
    Dim rowIdIdentity As Identification.IdentityBase = Identities.GetFlatAttributeIdentity("rowId", model.Cube)
    ' rowId uses Single aggregation, while the five identities above use List.
    rc.Properties.Add(rowIdIdentity, SQColumnType.Mixed, AggregationType.Single)
  End Sub

  ''' <summary>
  ''' When tableName is not found in the model, nothing is added and the classification gets no
  ''' category. When it is found, the category is limited to that table and marked as holding unique
  ''' rows.
  ''' </summary>
  Private Shared Sub AddGroupCategoriesToClassificationsByTypeTable(classification As Identification.ClassificationBase, model As DataModel.Model, tableName As String)
    Dim sourceTable As Table = Nothing
    If model.Tables.TryGetTable(tableName, sourceTable) Then
      Dim rowgroupCategory = model.GroupCategories.Add(classification)
      rowgroupCategory.AddTableFilter(sourceTable)
      rowgroupCategory.ContainsUniqueRows = True
    End If
  End Sub

#End Region


  ''' <summary>
  ''' Adds a group category for each IFC4 type table the model holds (EntityKeys names ending in
  ''' "Type"), filtered by that table, and gives back the group category root.
  ''' </summary>
  Public Shared Function AddToGroupCategoryClassification(model As Model) As ClassificationBase
    ' Each public field name of EntityKeys is used twice: once to build the inheritance hierarchy
    ' key for the cube lookup, and once to build the entity identity key that names the table.
    For Each field In GetType(EntityKeys).GetFields()
      ' The lookup runs for every field, before the suffix test. The test below then skips any
      ' field whose name lacks the "Type" suffix or whose lookup yields Nothing.
      Dim classification As ClassificationBase = model.Cube.Classifications(GetInheritanceHierarchyKey(field.Name))
      If field.Name.EndsWith("Type") AndAlso classification IsNot Nothing Then
        ' For a field whose name ends in "Type", the table name passed on comes from
        ' GetEntityIdentityKey of that same name. If no such table exists, the helper adds
        ' nothing.
        AddGroupCategoriesToClassificationsByTypeTable(classification, model, Identities.GetEntityIdentityKey(field.Name))
      End If
    Next
    ' The root is returned whether or not any categories were added in the loop.
    Return model.Cube.Classifications(DC.Classifications.GetGroupCategoryRootKey())
  End Function

  Public Shared Sub AssignTypeHierarchyToInstanceTables(model As Model)

  End Sub

End Class
End Namespace
