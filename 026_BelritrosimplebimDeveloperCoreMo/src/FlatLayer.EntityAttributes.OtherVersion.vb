' Copies naming attributes from an element row onto its type-instance row, choosing the attributes
' from the element table's classifications and identities. CopyStringAttribute reads the value
' under the attribute key of a set name and attribute name. It finds the type row's column by the
' attribute name alone and adds a string column through AddFlatAttributeStringColumn when the type
' table lacks one.
Imports Belritro.simplebim.Developer.Core.Application.Modules
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Layers
Imports Belritro.simplebim.Developer.Core.Libraries.DC
Imports Belritro.simplebim.Developer.Core.Libraries.IFC2x3
Imports Belritro.simplebim.Developer.Core.Progress
Imports Belritro.simplebim.Developer.Core.Units

' Members of FlatLayer that nothing calls (no step of Process reaches them), built on names defined nowhere: kept out of the build (README).

Partial Public NotInheritable Class FlatLayer

    Private Sub CopyEntityAttributes(ByVal dcObjectIFCTypeInstanceRow As row, ByVal dcElementRow As row, ByVal dcModel As model)

        ' GlobalId and Name are copied for every element row. The target column depends only on
        ' the attribute name, so the later IfcRoot copy of GlobalId writes to this same column.
        CopyStringAttribute(dcObjectIFCTypeInstanceRow, dcElementRow, CStrModelEntity, constAttributeNameGlobalId, dcModel)
        CopyStringAttribute(dcObjectIFCTypeInstanceRow, dcElementRow, CStrModelEntity, constAttributeNameName, dcModel)

        ' The IfcRoot and IfcSpace checks test the table's classifications by inheritance key; the
        ' checks below test its identities by entity key.
        If dcElementRow.Table.Classifications.Contains(GetInheritanceHierarchyKey(constIfcRoot)) Then
            CopyStringAttribute(dcObjectIFCTypeInstanceRow, dcElementRow, constIfcRoot, constAttributeNameGlobalId, dcModel)
        End If

        If dcElementRow.Table.Classifications.Contains(GetInheritanceHierarchyKey(constIfcSpace)) Then
            CopyStringAttribute(dcObjectIFCTypeInstanceRow, dcElementRow, constIfcSpace, constAttributeNameLongName, dcModel)
        End If

        '++ decomposed to align
        If dcElementRow.Table.Identities.Contains(GetEntityIdentityKey(constIfcElementEntityType)) Then
            CopyBooleanAttribute(dcObjectIFCTypeInstanceRow, dcElementRow, constIfcElement, constAttributeNameTag, dcModel)
            CopyBooleanAttribute(dcObjectIFCTypeInstanceRow, dcElementRow, constIfcElement, constAttributeNameIdentification, dcModel)
        End If

        If dcElementRow.Table.Identities.Contains(GetEntityIdentityKey(constIfcSpace)) Then
            CopyBooleanAttribute(dcObjectIFCTypeInstanceRow, dcElementRow, constIfcSpace, constAttributeNameGlobalId, dcModel)
            CopyBooleanAttribute(dcObjectIFCTypeInstanceRow, dcElementRow, constIfcSpace, constAttributeNameName, dcModel)
            CopyTypeAttribute(dcObjectIFCTypeInstanceRow, dcElementRow, CStrModelEntity, constAttributeNameGCIdsFull, dcModel)
            CopyStringAttribute(dcObjectIFCTypeInstanceRow, dcElementRow, constIfcRoot, constAttributeNameName, dcModel)
        End If

        If dcElementRow.Table.Identities.Contains(GetEntityIdentityKey(constIfcBuildingTypeName)) Then
            CopyStringAttribute(dcObjectIFCTypeInstanceRow, dcElementRow, constIfcElement, constAttributeNameTag, dcModel)
            ' Here the set is the element table's own name rather than a fixed set.
            CopyStringAttribute(dcObjectIFCTypeInstanceRow, dcElementRow, dcElementRow.Table.Name, constAttributeNameLongName, dcModel)
        End If

    End Sub

    Private Function AddFlatAttributeStringColumn(ByVal table As table, ByVal sourceName As String, ByVal dcModel As model) As StringColumn

        Dim columnIdentity As SemanticIdentity
        Dim layerColumn As StringColumn

        ' The new column's identity is built from the attribute name and model only, and the
        ' column is classified before it is returned.
        columnIdentity = GetIdentifierIdentity(sourceName, dcModel)
        layerColumn = DirectCast(table.Columns.Add(columnIdentity, ColumnType.String), StringColumn)
        Classify(layerColumn)

        Return layerColumn

    End Function

    Private Sub CopyStringAttribute(ByVal dcObjectIFCTypeInstanceRow As row, ByVal dcObjectRow As row, ByVal qSetName As String, ByVal attributeName As String, ByVal dcModel As model)

        Dim dcObjectString As String = String.Empty
        Dim layerColumn As StringColumn
        Dim attributeKey As String

        ' When the element row has no string under the set's attribute key, nothing is written and
        ' no column is added.
        If dcObjectRow.Helper.TryGetString(GetAttributeIdentityKey(qSetName, attributeName), dcObjectString) Then

            attributeKey = GetAttributeIdentityKeyForType(attributeName)

            ' An existing column under the type key is cast to StringColumn and reused.
            If dcObjectIFCTypeInstanceRow.Table.Columns.Contains(attributeKey) Then
                layerColumn = DirectCast(dcObjectIFCTypeInstanceRow.Table.Columns(attributeKey), StringColumn)
            Else
                layerColumn = AddFlatAttributeStringColumn(dcObjectIFCTypeInstanceRow.Table, attributeName, dcModel)
            End If

            ' The value is wrapped as a StringValue and stored under the key of the column found
            ' or just added.
            dcObjectIFCTypeInstanceRow.Cells.Add(layerColumn.Key, New StringValue(dcObjectString))

        End If

    End Sub

End Class
