' Rewrites containment between rows of the IFC flat layer. performMoveItemsWithKnownContainer
' gathers each row's references from three containment-related reference-list columns into one new
' list column. It can extend that list with references the containers themselves carry, through
' getContainedByValueList. It then gives container tables a ReferencedBy column over the new
' column and finally asks the containment helper to refresh the model.
' addLayerTableSourceAttribute stamps rows of selected tables with their table's readable name,
' and smaller helpers test a row's PredefinedType or add flat-aspect columns.
#Region " Imports "

Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Views
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Progress
Imports Belritro.Simplebim.Developer.Core.DataCube.Layers
Imports Belritro.Simplebim.Developer.Core.DataCube.ModuleConfiguration
Imports Belritro.Simplebim.Developer.Core.Math
Imports System.Drawing
Imports Belritro.Simplebim.Developer.Core.DataCube.Exceptions
Imports Belritro.Simplebim.Developer.Core.DataCube.Validation
Imports Belritro.Simplebim.Developer.Core.DataCube.Annotations

#End Region

Namespace Simplebim.Developer.Core.Modules.IFC4Layers

    Partial Public NotInheritable Class IFCFlatLayer
        Implements Layers.ILayerModule, IWithProgressReporting, IWithModuleConfiguration

        ''' <summary>
        ''' Identity whose key marks tables whose rows may pass on their CoordinateIndex references;
        ''' getContainedByValueList reads its Key, so it must be assigned before that method runs.
        ''' </summary>
        Private coordinateIndex As IdentityBase

        ''' <summary>
        ''' True only when the row has a PredefinedType string equal to either the table-header or
        ''' the table-data-types constant; a missing value yields False.
        ''' </summary>
        Private Function determinColumnNeedsDeletion(ByVal t As Row) As Boolean
            Dim s = t.Helper.GetStringValue("PredefinedType")
            Return s IsNot Nothing AndAlso _
                (s.Value = Libraries.IFC4.Base.TableHeader Or s.Value = Libraries.IFC4.Base.TableDataTypes)
        End Function

        ''' <summary>
        ''' Adds to tbl a string column whose identity is the flat attribute identity for
        ''' containedById in the model's cube, then applies the flat aspect before returning the
        ''' column.
        ''' </summary>
        Private Function getOrCreateContainedByColumn(ByVal tbl As Table, ByVal containedById As String, ByVal model As Model) As StringColumn
            Dim col As StringColumn

            Dim containedById2 As SemanticIdentity
            containedById2 = Libraries.IFC4.Identities.GetFlatAttributeIdentityForType(containedById, model.Cube)

            col = tbl.Columns.Add(containedById2, ColumnType.String)

            FlatAspect(col)
            Return col
        End Function

        ''' <summary>
        ''' Adds a Boolean column whose identity comes from baseName alone, converts it to
        ''' BooleanColumn and applies the flat aspect.
        ''' </summary>
        Private Function getOrCreateIsSpatialColumn(ByVal tbl As Table, ByVal namespaceIdentifier As String, ByVal baseKey As String, ByVal baseName As String, ByVal model As Model) As BooleanColumn
            Dim col As BooleanColumn

            Dim isSpatial As SemanticIdentity
            isSpatial = Libraries.IFC4.Identities.GetFlatAttributeIdentityForType(baseName, model.Cube)
            col = CType(tbl.Columns.Add(isSpatial, ColumnType.Boolean), BooleanColumn)

            FlatAspect(col)
            Return col
        End Function

        ''' <summary>
        ''' Works in one pass over model.Tables, so identities and classifications are resolved once
        ''' up front; each qualifying table gets its new list column added and filled before the
        ''' next table is visited.
        ''' </summary>
        Private Sub performMoveItemsWithKnownContainer(ByVal model As Model)
            Const IMPLIES_CONCEPT_KEY As String = "DE.CommonItemDefinitions.ImpliesContentType"

            Dim containedByKey As String = Libraries.IFC4.Identities.GetJumpAttributeIdentityKey(Libraries.IFC4.INamespace.PredefinedTypeNamespace, "localizedName")
            Dim containedById As String = Libraries.IFC4.Identities.GetJumpAttributeIdentityKey(Libraries.IFC4.INamespace.PredefinedTypeNamespace, Libraries.IFC4.PredefinedTypes.PredefinedTypeContainedBy)
            Dim containerKey As String = Libraries.IFC4.Identities.GetJumpAttributeIdentityKey(Libraries.IFC4.PredefinedTypes.PredefinedTypeContainedBy, "Container")
            Dim containerClassificationKey As String = Libraries.DC.Classifications.GetClassificationKey(Libraries.IFC4.PredefinedTypes.PredefinedTypeContainedBy)
            Dim refByCategoryKey As String = Libraries.IFC4.Classifications.GetInheritanceHierarchyKey(Libraries.IFC4.INamespace.PredefinedTypeNamespace)

            ' Looked up by CoordinateIndexKey; rows gain their containers' indirect references
            ' only when their table carries this identity.
            Dim containedByColumnIdentity As SemanticIdentity = model.Cube.Identities.Item(CoordinateIndexKey)

            Dim implieByConcept As IdentityBase = model.Cube.Identities.Item(IMPLIES_CONCEPT_KEY)

            Dim containedByIdentity As SemanticIdentity = model.Cube.Identities.Item(containedByKey)
            Dim containedByIdIdentity As SemanticIdentity = model.Cube.Identities.Item(containedById)
            Dim containerIdentity As SemanticIdentity = model.Cube.Identities.Item(containerKey)
            Dim newContainedByIdentity As SemanticIdentity = Libraries.DC.Identities.GetIdentity("CoordinateIndex", model)
            Dim refByIdentity As SemanticIdentity = Libraries.DC.Identities.GetIdentity("ReferencedBy", model)

            Dim containerClassification As ClassificationBase = model.Cube.Classifications.Item(containerClassificationKey)
            Dim refByClassification As ClassificationBase = model.Cube.Classifications.Item(refByCategoryKey)

            For Each tbl As Table In model.Tables
                Dim containedByColumn As ReferenceListColumn = tbl.Columns.Item(containedByIdentity.Key)
                Dim containedById2 As ReferenceListColumn = tbl.Columns.Item(containedByIdIdentity.Key)
                Dim containerColumn As ReferenceListColumn = tbl.Columns.Item(containerIdentity.Key)

                'for tables that have direct reference to container we need to find the right category
                Dim tblRefIsContainer As Boolean
                tblRefIsContainer = tbl.Classifications.Contains(containerClassification.Key)

                ' A table qualifies when it has either contained-by column and is either
                ' classified as a container or carries the implied-concept identity; a container
                ' column on its own does not cause the new column to be added.
                If (containedByColumn IsNot Nothing Or containedById2 IsNot Nothing) AndAlso _
                    (tblRefIsContainer Or tbl.Identities.Contains(implieByConcept)) Then

                    Dim containedByColumn2 As ReferenceListColumn

                    ' The new list column uses the identity obtained for CoordinateIndex; its
                    ' cells are filled row by row below.
                    containedByColumn2 = CType(tbl.Columns.Add(newContainedByIdentity, ColumnType.Reference, AggregationType.List), ReferenceListColumn)
                    containedByColumn2.ListType = ListType.List

                    For Each row As Row In tbl.Rows
                        ' Each row starts with a fresh list and the three source columns are
                        ' merged in, so contained-by [A] and container [B] give [A, B].
                        Dim refToContainersList As New CellValues.ReferenceValueList(containedByColumn2.ListType)

                        If containedByColumn IsNot Nothing Then refToContainersList.Merge(CType(row.Cells(containedByColumn.Key).Value, CellValues.ReferenceValueList))

                        If containedById2 IsNot Nothing Then refToContainersList.Merge(CType(row.Cells(containedById2.Key).Value, CellValues.ReferenceValueList))

                        If containerColumn IsNot Nothing Then refToContainersList.Merge(CType(row.Cells(containerColumn.Key).Value, CellValues.ReferenceValueList))

                        ' Rows with no references get no cell in the new column, and the indirect
                        ' lookup is skipped for them because it only follows existing references.
                        If refToContainersList.Count > 0 Then

                            If tbl.Identities.Contains(containedByColumnIdentity) Then
                                Dim newContainedByList As CellValues.ReferenceValueList
                                ' Example: a row referencing containers A and B, where only A's
                                ' row has a valid CoordinateIndex cell holding [X], ends with [A,
                                ' B, X].
                                newContainedByList = getContainedByValueList(row, refToContainersList)

                                If newContainedByList.Count > 0 Then

                                    refToContainersList.Merge(newContainedByList)
                                End If
                            End If

                            row.Cells.Add(containedByColumn2.Key, refToContainersList)
                        End If

                    Next
                End If

                ' Same test as tblRefIsContainer, but it runs whether or not the table qualified
                ' above; container tables get a ReferencedBy column tied to the new column's
                ' identity and to the inheritance-hierarchy classification.
                If tbl.Classifications.Contains(containerClassification.Key) Then
                    Dim refByCol As ReferencedByColumn
                    refByCol = tbl.Columns.Add(refByIdentity, refByClassification, newContainedByIdentity)
                    FlatAspect(refByCol)
                End If
            Next

            ' Called once, after every table has its new columns, so the helper works on the
            ' merged lists of the whole model.
            Libraries.DC.ContainmentHelper.UpdateContainedByInformation(model)
        End Sub

        ''' <summary>
        ''' Create key values based on contained item references
        ''' </summary>
        Private Function getContainedByValueList(ByVal row As Row, ByVal containerReferenceList As CellValues.ReferenceValueList) As CellValues.ReferenceValueList
            ' Stays empty when no reference leads to a usable row; the caller merges the result
            ' only if it has entries.
            Dim containedByKeyList As New CellValues.ReferenceValueList
            Dim containedByCell As Cell
            Dim refItem As Row
            Dim coordinateIndexColumn As ColumnBase

            For Each reference As CellValues.ReferenceValue In containerReferenceList
                ' A reference that resolves to no row is skipped instead of raising an error.
                refItem = row.Table.Model.Helper.GetTableRow(reference)

                If refItem IsNot Nothing AndAlso refItem.Table.Identities.Contains(coordinateIndex.Key) Then
                    ' The column is found by the literal key CoordinateIndex; tables without it,
                    ' and cells whose status is not Valid, contribute nothing.
                    coordinateIndexColumn = refItem.Table.Columns.Item("CoordinateIndex")
                    If coordinateIndexColumn IsNot Nothing Then
                        containedByCell = refItem.Cells(coordinateIndexColumn.Key)

                        If containedByCell.Status = CellStatus.Valid Then
                            containedByKeyList.Merge(CType(containedByCell.Value, CellValues.ReferenceValueList))
                        End If
                    End If
                End If
            Next

            Return containedByKeyList
        End Function

        ''' <summary>
        ''' Marks rows of container-related and flat-layer tables with the readable name of the
        ''' table they belong to, in a column whose identity is flagged as internal.
        ''' </summary>
        Private Sub addLayerTableSourceAttribute(ByVal model As Model)
            Dim containedByClassification As SemanticClassification
            containedByClassification = Libraries.DC.Classifications.GetClassificationIdentity(Libraries.DC.ClassificationNamespaces.DecorationClassifications & ":LayerTableSource", model)

            Dim sourceTableIdentity As SemanticIdentity
            sourceTableIdentity = Libraries.DC.Identities.GetIdentity("DC.LayerTableSource", model)

            ' Tags the identity as an internal attribute before any column is created from it.
            sourceTableIdentity.Metadata.SetItem(Libraries.DC.AttributeNamespaces.InternalAttributes)

            Dim refByCategoryKey As String
            refByCategoryKey = Libraries.IFC4.Classifications.GetInheritanceHierarchyKey(Libraries.IFC4.PredefinedTypes.PredefinedTypeContainedBy)
            Dim containerClassificationKey As String
            containerClassificationKey = Libraries.DC.Classifications.GetClassificationKey(Libraries.DC.ClassificationNamespaces.DecorationClassifications & ":LayerTableSource")

            For Each tbl As Table In model.Tables
                ' A table qualifies through either classification key or by carrying the FlatLayer
                ' identity.
                If tbl.Classifications.Contains(refByCategoryKey) OrElse
                    tbl.Classifications.Contains(containerClassificationKey) OrElse tbl.Identities.Contains(Libraries.IFC4.Identifiers.PredefinedTypes.FlatLayer) Then
                    Dim tableSourceColumn As ColumnBase

                    ' An existing column is reused, so repeated calls do not add a second one; the
                    ' classification is attached only when the column is created here.
                    If Not tbl.Columns.Contains("DC.LayerTableSource") Then
                        tableSourceColumn = tbl.Columns.Add(sourceTableIdentity, ColumnType.String)
                        tableSourceColumn.Classifications.Add(containedByClassification)
                    Else
                        tableSourceColumn = tbl.Columns.Item("DC.LayerTableSource")
                    End If

                    For Each row As Row In tbl.Rows
                        ' Every row of the table gets the same value, the natural-language form of
                        ' tbl.Name.
                        row.Cells.Add(tableSourceColumn.Key, Libraries.IFC4.Identities.GetNaturalLanguageName(tbl.Name, True))
                    Next
                End If
            Next
        End Sub

    End Class

End Namespace
