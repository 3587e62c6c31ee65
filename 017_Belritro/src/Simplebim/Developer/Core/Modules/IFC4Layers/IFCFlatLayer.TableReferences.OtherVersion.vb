' Flattens the resources referenced by a source row into one flat target row.
' FlattenTableReferences reads the row's ParentReferences list. Each referenced row with a
' readable Id string is dispatched by the identity of its table: Instance(3) tables go to
' FlattenTypeAttributes, and unflagged Instance(26) tables go to
' FlattenHasReferenceValueListAttribute. That routine walks RelatedObjects with the same dispatch
' and recurses. AddElementAttributes picks string and boolean attributes by the source table's
' classifications and identities. AddBooleanAttribute creates a missing flat column before copying
' its value.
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

' Members of IFCFlatLayer that nothing calls (no step of Process reaches them), built on names defined nowhere: kept out of the build (README).

Namespace Simplebim.Developer.Core.Modules.IFC4Layers
    Partial Public NotInheritable Class IFCFlatLayer

        ''' <summary>
        ''' Flattens the 'parent' resources of the source table based on its reference list column.
        ''' The function adds the flat attributes and the referenced objects to the target table.
        ''' </summary>
        Private Sub FlattenTableReferences(targetFlatTable As Table, targetRow As Row, sourceTable As Table, sourceRow As Row, language As String, includeHierarchy As Boolean, model As Model)
            ' These locals start as Nothing because TryGetColumn fills its column argument by
            ' reference.
            Dim columnParentReferences As ColumnBase = Nothing
            Dim cellParentReferences As Cell = Nothing
            Dim parentReferenceList As ReferenceValueList = Nothing
            Dim childRow As Row = Nothing
            Dim tableName As String = Nothing
            Dim elementNameColumn As ColumnBase = Nothing

            ' The method returns without writing anything when the table has no ParentReferences
            ' column or when its cell status is not OK.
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
            For Each childRow In parentReferenceList.GetRows(model)

                ' Get the referenced object name.
                If childRow.Table.TryGetColumn(Key.Column.Id, elementNameColumn) Then
                    ' A referenced row whose table lacks an Id column, or whose Id cell is not OK,
                    ' is skipped even when its identity would match.
                    Dim elementNameCell As Cell = childRow.Cells(elementNameColumn.Key)
                    If elementNameCell.Status = CellStatus.OK Then
                        ' The Id text becomes the tableName that FlattenTypeAttributes receives.
                        tableName = CType(elementNameCell.Value, StringValue).Value

                        ' Identity 3 is tested first, so a table carrying both identities takes
                        ' the attributes branch.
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

            ' The column and cell are read directly here, without the TryGetColumn and status
            ' checks that the parent walk uses. Only a Nothing list ends the call early.
            Dim relatedObjectsListColumn As ColumnBase = sourceTable.Columns(Key.Column.RelatedObjects)
            relatedObjectsList = CType(sourceRow.Cells(relatedObjectsListColumn.Key).Value, ReferenceValueList)

            If relatedObjectsList Is Nothing Then Return

            ' Each related row of the second identity recurses with the same target row, so every
            ' level of the chain writes into one flat row. Only IsFlagged stops a branch.
            For Each relatedObj As ReferenceValue In relatedObjectsList

                ' Get the related row
                If relatedObj.TryGetRow(model, sourceRelated) Then

                    ' Get TableName
                    Dim elementNameColumn As ColumnBase = sourceRelated.Table.Columns(Key.Column.Id)
                    ' Here the Id is also read directly and cast to StringValue. This differs from
                    ' the checked read in FlattenTableReferences.
                    Dim tableName As String = CType(sourceRelated.Cells(elementNameColumn.Key).Value, StringValue).Value

                    If sourceRelated.Table.Identities.Contains(Identities.Instance(3)) Then
                        'Attributes
                        FlattenTypeAttributes(targetFlatTable, targetRow, sourceRelated, language, tableName, includeHierarchy, model)

                    ElseIf sourceRelated.Table.Identities.Contains(Identities.Instance(26)) AndAlso Not IsFlagged(sourceRelated) Then
                        'HasReferenceValueListAttribute
                        FlattenHasReferenceValueListAttribute(targetFlatTable, targetRow, sourceRelated.Table, sourceRelated, language, includeHierarchy, model)

                    End If
                Else
                    ' A reference that does not resolve to a row in the model is skipped.
                    Continue For
                End If
            Next
        End Sub

        ''' <summary>
        ''' Copies a boolean attribute of 'sourceRow' to a flat attribute column of 'targetRow'.
        ''' </summary>
        Private Sub AddBooleanAttribute(targetRow As Row, sourceRow As Row, entityName As String, attributeName As String, model As Model)
            Dim targetKey As String = Nothing
            Dim booleanValue As BooleanValue = Nothing
            Dim targetColumn As ColumnBase = Nothing

            ' The flat key comes from attributeName alone. IsExternal from IfcSpatialElement and
            ' IsExternal from IfcBuildingElement therefore land in the same flat column.
            targetKey = Identities.GetFlatAttributeIdentityKeyForType(attributeName)
            If Not targetRow.Table.TryGetColumn(targetKey, targetColumn) Then
                ' The column is created before the value is looked up, so it exists even when the
                ' source row has no value.
                targetColumn = AddFlatBooleanColumn(targetRow.Table, targetRow.Table.Name, sourceRow.Table.TypeName, attributeName, model)
            End If

            ' The source is looked up by entity and attribute together, unlike the flat key.
            If sourceRow.Helper.TryGetBooleanValue(Identities.GetAttributeIdentityKey(entityName, attributeName), booleanValue) Then
                ' A cell is added only when a boolean is found; otherwise targetRow gets no cell
                ' for it.
                targetRow.Cells.Add(targetColumn.Key, booleanValue.Value)
            End If
        End Sub

        ''' <summary>
        ''' Adds the common string and boolean attributes of 'sourceRow' to 'targetRow'.
        ''' </summary>
        Private Sub AddElementAttributes(targetRow As Row, sourceRow As Row, model As Model)

            ' GlobalId and Name are copied for every source row regardless of its table.
            AddStringAttribute(targetRow, sourceRow, Key.Table.IfcRoot, Key.Attribute.GlobalId, model)
            AddStringAttribute(targetRow, sourceRow, Key.Table.IfcRoot, Key.Attribute.Name, model)

            ' Matching the inheritance hierarchy key also admits tables of subtypes of IfcObject.
            If sourceRow.Table.Classifications.Contains(Classifications.GetInheritanceHierarchyKey(Key.Table.IfcObject)) Then
                AddStringAttribute(targetRow, sourceRow, Key.Table.IfcObject, Key.Attribute.ObjectType, model)
            End If

            If sourceRow.Table.Classifications.Contains(Classifications.GetInheritanceHierarchyKey(Key.Table.IfcElement)) Then
                AddStringAttribute(targetRow, sourceRow, Key.Table.IfcElement, Key.Attribute.Tag, model)
            End If

            ' These two groups test identities rather than classifications.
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

            ' For element types, ObjectType is read under the IfcElement entity key, and
            ' ElementType under the source table's own name.
            If sourceRow.Table.Classifications.Contains(Classifications.GetInheritanceHierarchyKey(Key.Table.IfcElementType)) Then
                AddStringAttribute(targetRow, sourceRow, Key.Table.IfcElement, Key.Attribute.ObjectType, model)
                AddStringAttribute(targetRow, sourceRow, sourceRow.Table.Name, Key.Attribute.ElementType, model)
            End If

        End Sub

End Class
End Namespace
