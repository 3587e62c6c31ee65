' Finds tables carrying the building-element-proxy classification, adds a string column to each,
' and inspects each of their rows' representation maps to label the geometry as extrusion, mixed,
' unknown or multiple items. Apply and ApplyModel both lead into AddGeometryTypes. It first
' creates a message table, then hands each candidate row to ClassifyRowGeometry. The label is
' written twice: as a new row in the message table and into the new column of the source row. Rows
' whose maps yield no label are left untouched in both places.
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.Libraries

Partial Public Class GeometryTypesTemplate
#Region " Fields "
    ''' <summary>
    ''' Set by CreateGeometryTypesTable on every run to the added-from-template classification and
    ''' attached to the message table.
    ''' </summary>
    Private geometryTypesClassification As SemanticClassification
#End Region ' Fields
#Region " Methods "
    Public Sub New()
        InitializeFields(Me)
    End Sub

    ''' <summary>
    ''' Passes the view's underlying model, so AddGeometryTypes iterates all of that model's tables.
    ''' </summary>
    Public Sub Apply(ByVal modelView As ModelView)
        AddGeometryTypes(modelView.Model)
    End Sub

    Friend Sub ApplyModel(ByVal o As Model)
        AddGeometryTypes(o)
    End Sub

    Private Sub AddGeometryTypes(ByVal o As Model)
        Dim proxyKey As String
        Dim tableKey As ClassificationKey
        Dim firstRowKey As ClassificationKey
        Dim secondRowKey As ClassificationKey
        Dim columnIdentity As SemanticIdentity
        Dim geometryTable As Table

        ' The message table is created before any scanning, so it is added even when no table
        ' matches, and then it stays empty.
        geometryTable = CreateGeometryTypesTable(o)
        proxyKey = IFC2x3.Classifications.GetInheritanceHierarchyKey("building_element_proxy_NotDefined")
        ' All three keys come from the same proxy classification, so the branches inside the row
        ' loop test the same condition as the table filter.
        tableKey = o.Cube.Classifications(proxyKey).Key
        firstRowKey = o.Cube.Classifications(proxyKey).Key
        secondRowKey = o.Cube.Classifications(proxyKey).Key
        columnIdentity = DC.Identities.GetIdentity("IfcProduct", o)

        For Each sourceTable As Table In o.Tables
            If sourceTable.Classifications.Contains(tableKey) Then
                ' One type column is added per matching table, and cells stay unset for rows that
                ' get no label.
                Dim typeColumn As ColumnBase = sourceTable.Columns.Add(columnIdentity, ColumnType.String)
                For Each sourceRow As Row In sourceTable.Rows
                    ' This tests the table's classifications, not the row's, so every row of a
                    ' matching table reaches ClassifyRowGeometry.
                    If sourceTable.Classifications.Contains(firstRowKey) Then
                        ClassifyRowGeometry(geometryTable, typeColumn, sourceRow, o)
                    ElseIf sourceTable.Classifications.Contains(secondRowKey) Then
                        ClassifyRowGeometry(geometryTable, typeColumn, sourceRow, o)
                    End If
                Next
            End If
        Next
    End Sub

    Private Function CreateGeometryTypesTable(ByVal o As Model) As Table
        Dim identity As SemanticIdentity
        Dim geometryTable As Table
        identity = DC.Identities.GetIdentity("GeometryTypes_Table", o)
        geometryTable = o.Tables.Add(identity)
        Me.geometryTypesClassification = DC.Classifications.GetClassificationIdentity(DC.Classifications.KEY_ADDEDFROMTEMPLATE, o)
        geometryTable.Classifications.Add(Me.geometryTypesClassification)
        identity = DC.Identities.GetIdentity("message", o)
        geometryTable.Columns.Add(identity, ColumnType.String)
        Return geometryTable
    End Function

    Private Sub ClassifyRowGeometry(ByVal geometryTable As Table, ByVal typeColumn As ColumnBase, ByVal sourceRow As Row, ByVal o As Model)
        Dim geometryType As String = String.Empty
        ' Follows RepresentationMaps, then its Items list, then each map's MappedItems. A missing
        ' link at any step leaves the label empty, and the row is then skipped at the end.
        Dim mapsValue As ReferenceValue = sourceRow.Helper.GetReferenceValue("RepresentationMaps")
        If mapsValue IsNot Nothing Then
            Dim mapList As ReferenceValueList = o.Helper.GetReferencedReferenceListValue(mapsValue, "Items")
            If mapList IsNot Nothing Then
                ' Each map can overwrite the label, so the last map that sets one wins. For
                ' example, a first map with three mapped items gives "Type: Multiple items", then
                ' a second map with one IfcExtrudedAreaSolid changes it to "Type: Extrusion".
                For Each mapValue As ReferenceValue In mapList
                    Dim itemList As ReferenceValueList = o.Helper.GetReferencedReferenceListValue(mapValue, "MappedItems")
                    If itemList Is Nothing Then
                        Continue For
                    End If
                    ' Only a single mapped item is inspected further. An empty list or several
                    ' items both count as multiple items.
                    If itemList.Count <> 1 Then
                        geometryType = "Type: Multiple items"
                        Continue For
                    End If
                    Dim itemRow As Row = o.Helper.GetTableRow(itemList.First)
                    Dim itemIdentities As TableIdentityCollection = itemRow.Table.Identities
                    If itemIdentities.Contains(IFC2x3.Identities.GetEntityIdentityKey("IfcFacetedBrep")) Then
                        Dim shellValue As ReferenceValue = itemRow.Helper.GetReferenceValue("Outer")
                        ' A brep without an Outer reference keeps whatever label an earlier map
                        ' set, as does an item that is neither a brep nor an extrusion.
                        If shellValue IsNot Nothing Then
                            Dim shellRow As Row = o.Helper.GetTableRow(shellValue)
                            If shellRow.Table.Identities.Contains(IFC2x3.Identities.GetEntityIdentityKey("IfcPolyLoop")) Then
                                geometryType = "Type: Mixed"
                            ElseIf shellRow.Table.Identities.Contains(IFC2x3.Identities.GetEntityIdentityKey("IfcIndexedPolygonalFace")) Then
                                geometryType = "Type: Mixed"
                            Else
                                geometryType = "Type: Unknown"
                            End If
                        End If
                    ElseIf itemIdentities.Contains(IFC2x3.Identities.GetEntityIdentityKey("IfcExtrudedAreaSolid")) Then
                        geometryType = "Type: Extrusion"
                    End If
                Next
            End If
        End If
        ' Unlabelled rows write nothing, so the message table holds only rows that received a
        ' label.
        If String.IsNullOrEmpty(geometryType) Then Return
        Dim messageColumn As ColumnBase = geometryTable.Columns("message")
        ' The message row is created from the source row, so each message corresponds to one
        ' source row.
        Dim messageRow As Row = geometryTable.Rows.Add(sourceRow)
        messageRow.Cells.Add(messageColumn.Key, New StringValue(geometryType))
        sourceRow.Cells.Add(typeColumn.Key, New StringValue(geometryType))
    End Sub
#End Region ' Methods
End Class
