Imports Belritro.Simplebim.Developer.Core.Libraries
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Core.Units

Namespace Simplebim.Developer.Core.Modules.IFC4Layers
    Partial Public NotInheritable Class IFCFlatLayer

#Region " ==== FLATTENING (TABLES, ATTRIBUTES, PROPERTIES) ================================================================================================================="

        ''' <summary>
        ''' Flattens the 'parent' resources of the source table based on its reference list column.
        ''' The function adds the flat attributes and the referenced objects to the target table.
        ''' </summary>
        Private Sub FlattenTableReferences(targetFlatTable As Table, targetRow As Row, sourceTable As Table, sourceRow As Row, language As String, includeHierarchy As Boolean, model As Model)
            Dim columnParentReferences As ColumnBase = Nothing
            Dim cellParentReferences As Cell = Nothing
            Dim parentReferenceList As ReferenceValueList = Nothing
            Dim childRow As Row = Nothing
            Dim tableName As String = Nothing
            Dim elementNameColumn As ColumnBase = Nothing

            ' If the source table has no parent-reference column, or its cell is not OK, nothing
            ' is added to the target row.
            If sourceTable.TryGetColumn(Key.Column.ParentReferences, columnParentReferences) Then
                cellParentReferences = sourceRow.Cells(columnParentReferences.Key)
                If cellParentReferences.Status = CellStatus.OK Then
                    parentReferenceList = CType(cellParentReferences.Value, ReferenceValueList)
                Else
                    Return
                End If
            Else
                Return
            End If

            ' ### Flatten Resources
            For Each childRow In model.Helper.GetTableRows(parentReferenceList)

                ' Get the referenced object name.
                If childRow.Table.TryGetColumn(Key.Column.Id, elementNameColumn) Then
                    Dim elementNameCell As Cell = childRow.Cells(elementNameColumn.Key)
                    If elementNameCell.Status = CellStatus.OK Then
                        tableName = CType(elementNameCell.Value, StringValue).Value

                        ' A table that has both identities takes the attribute branch only,
                        ' because this check comes first. Rows with neither identity, and excluded
                        ' rows, are skipped.
                        If childRow.Table.Identities.Contains(Identities.Instance(3)) Then
                            'Attributes
                            FlattenTypeAttributes(targetFlatTable, targetRow, childRow, language, tableName, includeHierarchy, model)

                        ElseIf childRow.Table.Identities.Contains(Identities.Instance(26)) AndAlso Not IsFlagged(childRow) Then
                            'HasReferenceValueListAttribute
                            FlattenHasReferenceValueListAttribute(targetFlatTable, targetRow, childRow.Table, childRow, language, includeHierarchy, model)

                        End If
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Recursively flattens the related objects of the source row.
        ''' The function adds the flat attributes of the related objects to the target table.
        ''' </summary>
        Private Sub FlattenHasReferenceValueListAttribute(targetFlatTable As Table, targetRow As Row, sourceTable As Table, sourceRow As Row, language As String, includeHierarchy As Boolean, model As Model)
            ' ### Child Tables
            ' - Flatten 'Decomposition' (Recursively)
            ' - Flatten 'Components'   (Recursively)
            Dim relatedObjectsList As ReferenceValueList = Nothing
            Dim sourceRelated As Row = Nothing

            Dim relatedObjectsListColumn As ColumnBase = sourceTable.Columns(Key.Column.RelatedObjects)
            relatedObjectsList = CType(sourceRow.Cells(relatedObjectsListColumn.Key).Value, ReferenceValueList)

            ' An empty related-objects cell ends this branch without adding anything.
            If relatedObjectsList Is Nothing Then Return

            ' Each related row of the second identity recurses with the same target row, so every
            ' level of the chain writes into one flat row. Only IsFlagged stops a branch.
            For Each relatedObj As ReferenceValue In relatedObjectsList

                ' Get the related row
                If relatedObj.TryGetRow(model, sourceRelated) Then

                    ' Get TableName
                    Dim elementNameColumn As ColumnBase = sourceRelated.Table.Columns(Key.Column.Id)
                    Dim tableName As String = CType(sourceRelated.Cells(elementNameColumn.Key).Value, StringValue).Value

                    If sourceRelated.Table.Identities.Contains(Identities.Instance(3)) Then
                        'Attributes
                        FlattenTypeAttributes(targetFlatTable, targetRow, sourceRelated, language, tableName, includeHierarchy, model)

                    ElseIf sourceRelated.Table.Identities.Contains(Identities.Instance(26)) AndAlso Not IsFlagged(sourceRelated) Then
                        'HasReferenceValueListAttribute
                        FlattenHasReferenceValueListAttribute(targetFlatTable, targetRow, sourceRelated.Table, sourceRelated, language, includeHierarchy, model)

                    End If
                Else
                    ' References that do not resolve to a row in the model are skipped.
                    Continue For
                End If
            Next
        End Sub

        ''' <summary>
        ''' Flattens the quantities referenced by the source row into measure columns of 'targetFlatTable'.
        ''' </summary>
        Private Sub FlattenIfcQuantityValues(targetFlatTable As Table, targetRow As Row, sourceTable As Table, sourceRow As Row, language As String, includeHierarchy As Boolean, model As Model)
            Dim quantityList As ReferenceValueList = Nothing
            Dim quantitiesColumn As ColumnBase = Nothing
            Dim quantityRow As Row = Nothing
            Dim nameValue As StringValue = Nothing
            Dim quantityName As String = Nothing
            Dim value As MeasureValue = Nothing
            Dim unit As UnitType = Nothing

            quantitiesColumn = sourceTable.Columns(Key.Column.Quantities)
            ' Tables without a quantities column contribute nothing.
            If quantitiesColumn Is Nothing Then Return
            quantityList = CType(sourceRow.Cells(quantitiesColumn.Key).Value, ReferenceValueList)

            For Each quantityReference As ReferenceValue In quantityList
                quantityRow = model.Helper.GetTableRow(quantityReference)
                If quantityRow Is Nothing Then Continue For

                nameValue = quantityRow.Helper.GetStringValue(Key.Column.Name)
                If nameValue IsNot Nothing Then
                    quantityName = nameValue.Value
                Else
                    ' All unnamed quantities of a row get the same name and so target the same
                    ' measure column.
                    quantityName = Key.Value.UnnamedQuantity
                End If

                ' The unit is reset on every pass but the value is not. The None check below is
                ' what keeps the previous quantity's value from being written under this name.
                unit = UnitType.None

                ' The first matching quantity identity wins. Quantities of any other kind, or with
                ' no measure value, leave the unit at None and are skipped. Weight quantities are
                ' stored with the Mass unit.
                If quantityRow.Table.Identities.Contains(Key.Table.IfcQuantityLength) Then
                    value = quantityRow.Helper.GetMeasureValue(Key.Column.LengthValue)
                    If value IsNot Nothing Then unit = UnitType.Length

                ElseIf quantityRow.Table.Identities.Contains(Key.Table.IfcQuantityArea) Then
                    value = quantityRow.Helper.GetMeasureValue(Key.Column.AreaValue)
                    If value IsNot Nothing Then unit = UnitType.Area

                ElseIf quantityRow.Table.Identities.Contains(Key.Table.IfcQuantityVolume) Then
                    value = quantityRow.Helper.GetMeasureValue(Key.Column.VolumeValue)
                    If value IsNot Nothing Then unit = UnitType.Volume

                ElseIf quantityRow.Table.Identities.Contains(Key.Table.IfcQuantityCount) Then
                    value = quantityRow.Helper.GetMeasureValue(Key.Column.CountValue)
                    If value IsNot Nothing Then unit = UnitType.Count

                ElseIf quantityRow.Table.Identities.Contains(Key.Table.IfcQuantityWeight) Then
                    value = quantityRow.Helper.GetMeasureValue(Key.Column.WeightValue)
                    If value IsNot Nothing Then unit = UnitType.Mass

                ElseIf quantityRow.Table.Identities.Contains(Key.Table.IfcQuantityTime) Then
                    value = quantityRow.Helper.GetMeasureValue(Key.Column.TimeValue)
                    If value IsNot Nothing Then unit = UnitType.Time

                End If

                If unit <> UnitType.None Then
                    ' The enum name is the unit text, for example UnitType.Area gives "Area".
                    Me.AddMeasureValue(targetFlatTable, targetRow, language, quantityName, unit.ToString(), value, unit, includeHierarchy, model)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Adds the common string and boolean attributes of 'sourceRow' to 'targetRow'.
        ''' </summary>
        Private Sub AddElementAttributes(targetRow As Row, sourceRow As Row, model As Model)

            ' GlobalId and Name are copied for every row. The other attributes are copied only
            ' when the row's table carries the matching classification or identity.
            AddStringAttribute(targetRow, sourceRow, Key.Table.IfcRoot, Key.Attribute.GlobalId, model)
            AddStringAttribute(targetRow, sourceRow, Key.Table.IfcRoot, Key.Attribute.Name, model)

            If sourceRow.Table.Classifications.Contains(Classifications.GetInheritanceHierarchyKey(Key.Table.IfcObject)) Then
                AddStringAttribute(targetRow, sourceRow, Key.Table.IfcObject, Key.Attribute.ObjectType, model)
            End If

            If sourceRow.Table.Classifications.Contains(Classifications.GetInheritanceHierarchyKey(Key.Table.IfcElement)) Then
                AddStringAttribute(targetRow, sourceRow, Key.Table.IfcElement, Key.Attribute.Tag, model)
            End If

            ' The flat key depends only on the attribute name. The spatial and building-element
            ' IsExternal and IsLoadBearing values therefore share one column, as do the two
            ' ObjectType copies.
            If sourceRow.Table.Identities.Contains(Key.Identity.SpatialElement) Then
                AddBooleanAttribute(targetRow, sourceRow, Key.Table.IfcSpatialElement, Key.Attribute.IsExternal, model)
                AddBooleanAttribute(targetRow, sourceRow, Key.Table.IfcSpatialElement, Key.Attribute.IsLoadBearing, model)
            End If

            If sourceRow.Table.Identities.Contains(Key.Identity.BuildingElement) Then
                AddBooleanAttribute(targetRow, sourceRow, Key.Table.IfcBuildingElement, Key.Attribute.IsExternal, model)
                AddBooleanAttribute(targetRow, sourceRow, Key.Table.IfcBuildingElement, Key.Attribute.IsLoadBearing, model)
                AddStringAttribute(targetRow, sourceRow, Key.Table.IfcBuildingElement, Key.Attribute.PredefinedType, model)
                AddStringAttribute(targetRow, sourceRow, Key.Table.IfcBuildingElement, Key.Attribute.Description, model)
            End If

            If sourceRow.Table.Identities.Contains(Classifications.GetInheritanceHierarchyKey(Key.Table.IfcElementType)) Then
                AddStringAttribute(targetRow, sourceRow, Key.Table.IfcElement, Key.Attribute.ObjectType, model)
                ' The entity name here is the source table's own name, not a fixed IFC entity.
                AddStringAttribute(targetRow, sourceRow, sourceRow.Table.Name, Key.Attribute.ElementType, model)
            End If

        End Sub

#End Region

#Region " ==== CELL EXTRACTION OF FLATTENED FORMAT ========================================================================================================================"

        ''' <summary>
        ''' Adds an integer quantity column to 'targetFlatTable' when missing and sets the value of 'targetRow'.
        ''' </summary>
        Private Sub AddIntegerQuantityValue(targetFlatTable As Table, targetRow As Row, quantitySetName As String, quantityName As String, unitName As String, value As IntegerValue, includeHierarchy As Boolean, model As Model)
            Dim targetKey As String = Nothing
            Dim targetIdentity As SemanticIdentity = Nothing
            Dim sourceName As String = Nothing
            Dim targetColumn As ColumnBase

            sourceName = targetFlatTable.Identities.SourceIdentity.Name
            ' The source name only feeds the new column's identity. The lookup key below does not
            ' use it.
            If sourceName = Key.Value.SourceToReplace Then
                sourceName = Key.Value.ReplacementSource
            End If

            If includeHierarchy Then
                targetKey = Identities.GetFlatQuantityIdentityKeyForType(quantitySetName, quantityName)
            Else
                targetKey = Identities.GetFlatQuantityIdentityKey(quantitySetName, quantityName)
            End If

            ' Existence is tested with a key built from the set and quantity names only. The unit
            ' name of the first call therefore fixes the column's identity, and later calls with
            ' another unit reuse that column.
            If Not targetFlatTable.Columns.Contains(targetKey) Then
                If includeHierarchy Then
                    targetIdentity = Identities.GetFlatQuantityIdentityForType(sourceName, quantitySetName, quantityName, unitName, model.Cube)
                Else
                    targetIdentity = Identities.GetFlatQuantityIdentity(sourceName, quantitySetName, quantityName, unitName, model.Cube)
                End If
                targetColumn = targetFlatTable.Columns.Add(targetIdentity, ColumnType.Integer)
                FlatAspect(targetColumn)
            End If

            ' The column is looked up again by key so the new-column and existing-column paths end
            ' the same way. The method returns without writing if no column is found.
            targetColumn = targetFlatTable.Columns(targetKey)
            If targetColumn Is Nothing Then Return

            targetRow.Cells.Add(targetColumn.Key, value)
        End Sub

        ''' <summary>
        ''' Copies a string attribute of 'sourceRow' to a flat attribute column of 'targetRow'.
        ''' </summary>
        Private Sub AddStringAttribute(targetRow As Row, sourceRow As Row, entityName As String, attributeName As String, model As Model)
            Dim attributeValue As String = String.Empty
            Dim targetColumn As ColumnBase = Nothing

            Dim targetKey As String = Identities.GetFlatAttributeIdentityKeyForType(attributeName)
            ' The column is created on the first row that needs it and reused for later rows of
            ' the same table.
            If Not targetRow.Table.TryGetColumn(targetKey, targetColumn) Then
                targetColumn = AddFlatStringColumn(targetRow.Table, attributeName, model)
            End If

            ' When the source row has no value for this attribute, no cell is added. The column,
            ' created above, still exists in the table.
            If sourceRow.Helper.TryGetString(Identities.GetAttributeIdentityKey(entityName, attributeName), attributeValue) Then
                ' Any column already stored under this key must be a StringColumn, or the
                ' DirectCast throws InvalidCastException.
                targetRow.Cells.Add(DirectCast(targetColumn, StringColumn).Key, New StringValue(attributeValue))
            End If
        End Sub

        ''' <summary>
        ''' Copies a boolean attribute of 'sourceRow' to a flat attribute column of 'targetRow'.
        ''' </summary>
        Private Sub AddBooleanAttribute(targetRow As Row, sourceRow As Row, entityName As String, attributeName As String, model As Model)
            Dim targetKey As String = Nothing
            Dim booleanValue As BooleanValue = Nothing
            Dim targetColumn As ColumnBase = Nothing

            targetKey = Identities.GetFlatAttributeIdentityKeyForType(attributeName)
            If Not targetRow.Table.TryGetColumn(targetKey, targetColumn) Then
                ' The boolean column is built from the target table's name and the source table's
                ' type name, unlike the string column, which is built from the attribute name
                ' alone.
                targetColumn = AddFlatBooleanColumn(targetRow.Table, targetRow.Table.Name, sourceRow.Table.TypeName, attributeName, model)
            End If

            ' A source row without this boolean leaves the target cell unset rather than False.
            If sourceRow.Helper.TryGetBooleanValue(Identities.GetAttributeIdentityKey(entityName, attributeName), booleanValue) Then
                targetRow.Cells.Add(targetColumn.Key, booleanValue.Value)
            End If
        End Sub

#End Region

    End Class
End Namespace
