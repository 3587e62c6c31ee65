' Upgrades the models in an IFC2x3 data cube to IFC4 conventions by rewriting identities and
' classifications on tables, columns, groups and model views. Process visits each model that has
' an IfcDoor table. If that model still has a ProjectTitle metadata entry, it removes the entry,
' then reclassifies group categories and groups and adjusts the column classifications of one
' table view. It then adds identities to the model's IFC tables. The partial class holds helpers
' that attach identities and classifications to existing tables and columns, add numeric and
' entity columns, swap the mandatory Express classification for the IFC2x3 one, and move
' shape-aspect geometry actors onto their owning shapes.
Imports Belritro.Simplebim.Developer.Core.Units
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Layers
Imports Belritro.Simplebim.Developer.Core.Libraries.DC.Classifications
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC2x3

Namespace Simplebim.Developer.Core.Libraries.IFC4

    Partial Public Class CubeLayerUpgradeIfc2x3ModelToIfc4
        Implements ICubeModelLayer

        ''' <summary>
        ''' Works in two passes. The first clears reference geometry actors on rows of every table
        ''' except entity-keyed and shape-aspect tables. The second moves actors from each shape
        ''' aspect onto the row it names in PartOfProductDefinitionShape. Merging runs after
        ''' clearing, so the merged actors are not wiped by the first pass.
        ''' </summary>
        Private Sub ReevaluateReferenceGeometryActors(model As Model)

            ' Both variables are reused as out targets for every table and row, so they are only
            ' meaningful right after a successful TryGet call.
            Dim referencedGeometryColumn As ColumnBase = Nothing
            Dim referencedGeometryList As CellValues.ReferenceValueList = Nothing

            For Each table In model.Tables

                If table.Identities.Contains(EntityIdentityKey) OrElse table.Identities.Contains(IfcShapeAspect) Then Continue For

                ' A table without the GeometryReference_31 column has every geometry-bearing row
                ' cleared, with no further test.
                If Not table.TryGetColumn("GeometryReference_31", referencedGeometryColumn) Then

                    For Each row In table.Rows

                        If Not row.HasReferenceGeometry3D Then Continue For

                        row.ReferenceGeometry3D.ClearActors()

                    Next

                    ' Skips the per-row reference test below, which needs the column found above.
                    Continue For

                End If

                For Each row In table.Rows

                    If Not row.HasReferenceGeometry3D Then Continue For

                    ' Rows whose reference list is missing or empty keep their actors; only rows
                    ' that reference at least one geometry are cleared.
                    If Not row.Helper.TryGetReferenceValueList(referencedGeometryColumn, referencedGeometryList) OrElse Not referencedGeometryList.Count > 0 Then Continue For

                    row.ReferenceGeometry3D.ClearActors()

                Next

            Next

            ' The indexer is checked for Nothing on the next line, so models without shape aspects
            ' skip the merge pass.
            Dim ifcShapeAspectTable = model.Tables(IfcShapeAspect)

            If ifcShapeAspectTable IsNot Nothing Then

                For Each shapeAspectRow In ifcShapeAspectTable.Rows

                    Dim shapeRepresentationRow As Row = Nothing

                    If shapeAspectRow.HasReferenceGeometry3D AndAlso shapeAspectRow.Helper.TryGetReferencedRow("PartOfProductDefinitionShape", shapeRepresentationRow) Then

                        ' The aspect's actors are added to the representation row and then cleared
                        ' from the aspect, so each actor ends up on one row, not both.
                        shapeRepresentationRow.ReferenceGeometry3D.MergeActors(shapeAspectRow.ReferenceGeometry3D)
                        shapeAspectRow.ReferenceGeometry3D.ClearActors()

                    End If

                Next

            End If

        End Sub

        ''' <summary>
        ''' Creates nothing: it looks up an existing table by name, adds the entity identity for the
        ''' IFC name and the context classification, and returns the table, or Nothing when no such
        ''' table exists.
        ''' </summary>
        Private Function CreateLayerlessTable(tableName As String, tableNameInIfc As String, contextClassificiation As ClassificationBase, model As Model) As Table

            Dim t = model.Tables(tableName)

            If t IsNot Nothing Then

                Dim i = EntityIdentities.GetIdentity(tableNameInIfc, model.Cube)

                t.Identities.Add(i)
                t.Classifications.Add(contextClassificiation)

            End If

            Return t

        End Function

        ''' <summary>
        ''' Does nothing when the table or the named column is missing; otherwise adds the attribute
        ''' identity for the IFC name and the context classification to that column.
        ''' </summary>
        Private Sub AddClassifications(ByVal t As Table, ByVal columnName As String, ByVal originalNameInIfc As String, contextClassificiation As ClassificationBase, ByVal cube As Cube)

            If t Is Nothing Then Exit Sub

            Dim c = t.Columns(columnName)

            If c Is Nothing Then Exit Sub

            Dim i = AttributeIdentities.GetIdentity(originalNameInIfc, cube)

            c.Identities.Add(i)

            c.Classifications.Add(contextClassificiation)

        End Sub

        ''' <summary>
        ''' The table is passed ByRef because a table that is not FullAccessTable is replaced by its
        ''' full-access conversion, and the caller's reference must point at the table that actually
        ''' receives the column. The general classification is always added; the unit and context
        ''' ones only when not Nothing.
        ''' </summary>
        Private Sub AddNumericColumn(ByRef t As Table, ByVal columnName As String, ByVal columnType As ColumnType, ByVal aggregationType As AggregationType, ByVal generalClassification As ClassificationBase, ByVal physicalUnitClassification As ClassificationBase, ByVal contextClassificiation As ClassificationBase, ByVal cube As Cube)

            If t Is Nothing Then Exit Sub

            If Not TypeOf t Is FullAccessTable Then t = t.Model.Tables.ConvertToFullAccess(t)

            Dim columnIdentity = AttributeIdentities.GetIdentity(columnName, cube)

            Dim c = t.Columns.Add(columnIdentity, columnType, aggregationType)

            c.Classifications.Add(generalClassification)

            If physicalUnitClassification IsNot Nothing Then c.Classifications.Add(physicalUnitClassification)

            If contextClassificiation IsNot Nothing Then c.Classifications.Add(contextClassificiation)

        End Sub


        ''' <summary>
        ''' Same steps as the overload above, but the column is created from a UnitType instead of a
        ''' ColumnType.
        ''' </summary>
        Private Sub AddNumericColumn(ByRef t As Table, ByVal columnName As String, ByVal unitType As UnitType, ByVal aggregationType As AggregationType, ByVal generalClassification As ClassificationBase, ByVal physicalUnitClassification As ClassificationBase, ByVal contextClassificiation As ClassificationBase, ByVal cube As Cube)

            If t Is Nothing Then Exit Sub

            If Not TypeOf t Is FullAccessTable Then t = t.Model.Tables.ConvertToFullAccess(t)

            Dim columnIdentity = AttributeIdentities.GetIdentity(columnName, cube)

            Dim c = t.Columns.Add(columnIdentity, unitType, aggregationType)

            c.Classifications.Add(generalClassification)

            If physicalUnitClassification IsNot Nothing Then c.Classifications.Add(physicalUnitClassification)

            If contextClassificiation IsNot Nothing Then c.Classifications.Add(contextClassificiation)

        End Sub

        ''' <summary>
        ''' Gives an existing IFC2x3 column an extra attribute identity under its data cube Express
        ''' name and tags it with the Express classification; a missing table or column is ignored.
        ''' </summary>
        Private Sub AddExpressName(tableName As String, columnNameInIfc2x3 As String, expressNameInDatacube As String, model As Model)

            Dim t = model.Tables(tableName)

            If t IsNot Nothing Then

                Dim c = t.Columns(columnNameInIfc2x3)

                If c IsNot Nothing Then

                    Dim i = AttributeIdentities.GetIdentity(expressNameInDatacube, model.Cube)

                    c.Identities.Add(i)

                    c.Classifications.Add(GetClassification(Classifications.Express, t.Cube))

                End If

            End If

        End Sub

        ''' <summary>
        ''' Returns Nothing when the table does not exist. If the cube has an inheritance hierarchy
        ''' classification for the Express name, the new column is typed by it; otherwise it is
        ''' typed by the plain entity identity. Either way it is marked as an Express inverse
        ''' attribute.
        ''' </summary>
        Private Function AddEntityColumn(tableName As String, columnName As String, originalNameInExpress As String, datatypeIdentityName As String, model As Model) As ColumnBase

            Dim cube = model.Cube
            Dim t = model.Tables(tableName)

            Dim c As ColumnBase = Nothing

            If t IsNot Nothing Then

                Dim columnIdentity = AttributeIdentities.GetIdentity(columnName, cube)
                Dim datatypeIdentity = cube.Identities(datatypeIdentityName)
                Dim hicar = cube.Classifications(Classifications.GetInheritanceHierarchyKey(originalNameInExpress))
                Dim [type] As IdentityBase

                If hicar IsNot Nothing Then
                    c = t.Columns.Add(columnIdentity, hicar, datatypeIdentity)
                Else
                    [type] = cube.Identities(Identities.GetEntityIdentityKey(originalNameInExpress))
                    c = t.Columns.Add(columnIdentity, [type], datatypeIdentity)
                End If

                c.Classifications.Add(GetExpressInverseClassification(cube))
                c.Classifications.Add(GetClassification(Classifications.Express, cube))

            End If

            Return c

        End Function

        ''' <summary>
        ''' Swaps the mandatory Express classification for the IFC2x3 mandatory one on every column
        ''' of every table; columns without the Express one are left unchanged.
        ''' </summary>
        Private Sub ChangeExpressClassificationForMandatoryProperties(model As Model)

            Dim expressClassification = GetExpressMandatoryClassification(model.Cube)

            Dim ifcClassification = GetIfc2x3MandatoryClassification(model.Cube)

            For Each t In model.Tables

                For Each c In t.Columns

                    If Not c.Classifications.Contains(expressClassification) Then Continue For

                    c.Classifications.Remove(expressClassification)

                    c.Classifications.Add(ifcClassification)

                Next

            Next

        End Sub

    End Class

    Public Class CubeLayerUpgradeIfc2x3ToIfc4 : Implements ICubeLayer

        Public Sub Process(cube As Cube) Implements ICubeLayer.Process

            For Each model In cube.Models

                ' Models without an IfcDoor table are skipped entirely, including the identity
                ' step at the end of the loop.
                If Not model.Tables.Contains(IfcDoor) Then Continue For

                'REMOVE A DEPRECATED METADATA ROW IN A WAY THAT WILL RESULT IN AUTOMATIC UPDATE OF THE MODELPROPERTIES TABLE
                'AND THE PROJECT TITLE FIELD IN THE MODELINFO WORKSHOP
                If model.Metadata.Contains("ProjectTitle") Then

                    ' The ProjectTitle entry acts as a marker: the upgrade steps below run only
                    ' while it is present, so once it is removed, a later pass over the same model
                    ' skips them.
                    model.Metadata.RemoveItem("ProjectTitle")

                    'ADDS THE GROUP CATEGORY CLASSIFICATION TO THE MODEL
                    AddGroupCategoryClassification(model)

                    'ADDS RESPECTIVE GROUP CATEGORIES TO THE GROUPS (HARDCODED!!!!)
                    Classifications.AddToGroupCategoryClassification(model)

                    'CHANGES GROUP CATEGORIES TO NEW IFC4 ONES
                    UpgradeGroupCategories(model)

                    'CHANGES GROUP CLASSIFICATIONS TO NEW IFC4 ONES INCLUDING GROUP PROPERTIES OF CLASSES
                    UpgradeGroups(model)

                    Dim propertyEnumerationPhysicalUnit = GetClassification(Classifications.IfcPropertyEnumeration, cube)
                    Dim elementQuantityPhysicalUnit = GetClassification(Classifications.IfcElementQuantity, cube)

                    ' The column reclassification is applied to each model view separately,
                    ' because classifications here belong to the view and not to the model.
                    For Each mv In model.ModelViews

                        AddReferencedIdentityFlatAttributeInformationRequirement(mv)

                    Next

                End If

                ' Runs for every IfcDoor model, whether or not the upgrade block above ran.
                Identities.AddBelritroIdentitiesToIfcTables(model)

            Next

        End Sub

        ''' <summary>
        ''' Maps each category's classification source key to its IFC4 name by replacing "Ifc2x3"
        ''' with "Ifc" (for example "Ifc2x3Zone" becomes "IfcZone"). A category keeps its old
        ''' classification when the cube has no classification under the new key.
        ''' </summary>
        Private Sub UpgradeGroupCategories(model As Model)
            Dim identityName As String
            Dim newGroupClassification As ClassificationBase

            For Each catgory In model.GroupCategories
                identityName = catgory.Classification.SourceKey
                identityName = identityName.Replace("Ifc2x3", "Ifc")
                newGroupClassification = model.Cube.Classifications(identityName)
                If newGroupClassification IsNot Nothing Then catgory.SetClassification(newGroupClassification)
            Next
        End Sub

        Private Sub UpgradeGroups(model As Model)
            Dim identityName As String
            Dim newGroupClassification As ClassificationBase
            Dim newGroupPropertyIdentity As IdentityBase
            ' Group properties are copied into new lists before any group is changed, so the
            ' updates below do not alter the collections being iterated.
            Dim groupInfo = New Dictionary(Of GroupKey, List(Of RowGroupProperty))
            Dim groupProperties As List(Of RowGroupProperty)

            For Each group In model.Groups
                groupProperties = New List(Of RowGroupProperty)(group.GroupProperties)
                groupInfo.Add(group.Key, groupProperties)
            Next

            Dim targetGroup As RowGroupBase
            ' Each group gets its classification renamed with the same "Ifc2x3"-to-"Ifc" rule.
            ' Inside that loop, the property pass walks every group's snapshot, not only the
            ' current group's.
            For Each group In model.Groups
                If group.HasClassification Then
                    identityName = group.Classification.SourceKey
                    identityName = identityName.Replace("Ifc2x3", "Ifc")
                    newGroupClassification = model.Cube.Classifications(identityName)
                    If newGroupClassification IsNot Nothing Then group.Classification = newGroupClassification
                End If
                For Each item In groupInfo
                    targetGroup = model.Groups(item.Key)
                    For Each groupProperty In item.Value
                        identityName = groupProperty.Definition.Identity.SourceKey
                        ' Only identities whose source key starts with "Ifc2x3" are swapped, for
                        ' the flat attribute identity with the same name; the property value is
                        ' moved from the old identity to the new one.
                        If identityName.StartsWith("Ifc2x3") Then
                            newGroupPropertyIdentity = Identities.GetFlatAttributeIdentity(groupProperty.Definition.Identity.Name, model.Cube)
                            targetGroup.GroupProperties.UpdateIdentityForPropertyValue(groupProperty.Definition.Identity, newGroupPropertyIdentity)
                        End If
                    Next
                Next
            Next

        End Sub

        ''' <summary>
        ''' Acts only when the view has the MicroProductMST table in scope and that table has the
        ''' flat attribute column for the MicroProductMST type. That column then gains the
        ''' ReferencedIdentity classification and loses the "Name." classification.
        ''' </summary>
        Private Sub AddReferencedIdentityFlatAttributeInformationRequirement(ByVal mv As ModelView)

            Dim composedMprColumnView As ColumnView
            Dim tableView = mv.InScopeTables("MicroProductMST")

            If tableView IsNot Nothing Then

                composedMprColumnView = tableView.InScopeColumns(IFC2x3.Identities.GetFlatAttributeIdentityForType(Types.MicroProductMST, mv.Model).Key)

                If composedMprColumnView IsNot Nothing Then
                    tableView.ColumnClassifications.Add(mv.Cube.Classifications("ReferencedIdentity"), composedMprColumnView)
                    tableView.ColumnClassifications.Remove(mv.Cube.Classifications("Name."), composedMprColumnView)
                End If

            End If

        End Sub

    End Class

End Namespace
