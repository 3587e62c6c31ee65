Imports Belritro.simplebim.Developer.Core
Imports Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex

Namespace IfcImport
Partial Friend Class GeometryCubeBuilder
Implements Belritro.simplebim.Developer.Core.Progress.IWithProgressReporting

#Region " Private variables "


#End Region

    ''' <summary>
    ''' Adds the identity columns to all tables that have the root classification and returns the entity IDs of these tables
    ''' </summary>
    ''' <remarks></remarks>
    Private Function AddClassificationColumns() As Dictionary(Of Long, Boolean)

        Dim _targetColumnDictionary As New Dictionary(Of Long, Boolean)


        Dim hierarchyKey As String = Libraries.IFC2x3.Classifications.GetInheritanceHierarchyKey(GlobalDravarex.ROOTTYPEID)
        Dim ifcrootClassification As Belritro.simplebim.Developer.Core.DataCube.Identification.ClassificationKey = Me._model.Cube.Classifications(hierarchyKey).Key

        Dim rawIdColumnIdentity As Belritro.simplebim.Developer.Core.DataCube.Identification.SemanticIdentity = Libraries.DC.Identities.GetIdentity("IfcRoot.rawId", Me._model)
        Dim idColumnIdentity As Belritro.simplebim.Developer.Core.DataCube.Identification.SemanticIdentity = Libraries.DC.Identities.GetIdentity("IfcRoot.id", Me._model)

        Dim ownerIdentity As Belritro.simplebim.Developer.Core.DataCube.Identification.SemanticIdentity = Libraries.DC.Identities.GetIdentity("IfcRoot.owner", Me._model)

        For Each table As Belritro.simplebim.Developer.Core.DataCube.DataModel.Table In Me._model.Tables

            ' With details attached, tables that already carry the owner identity are skipped, so
            ' their columns are not added twice.
            If Me._attachDetails Then
                If table.Classifications.Contains(ifcrootClassification) AndAlso Not table.Identities.Contains(ownerIdentity) Then
                    Dim entityId As Long = 0
                    entityId = IfcEngine.sdaiGetEntity(Me._modelHandle, table.Name)
                    ' Dictionary.Add throws if two tables resolve to the same entity ID. The flags
                    ' all start False.
                    _targetColumnDictionary.Add(entityId, False)
                    table.Columns.Add(idColumnIdentity, rawIdColumnIdentity, ownerIdentity)
                End If
            Else

                ' Without details, the columns are added to every root-classified table, whatever
                ' it already holds.
                If table.Classifications.Contains(ifcrootClassification) Then
                    Dim entityId As Long = 0
                    entityId = IfcEngine.sdaiGetEntity(Me._modelHandle, table.Name)
                    _targetColumnDictionary.Add(entityId, False)
                    table.Columns.Add(idColumnIdentity, rawIdColumnIdentity, ownerIdentity)
                End If

            End If

        Next

        Return _targetColumnDictionary

    End Function


    ''' <summary>
    ''' Collects the entity IDs of all tables that have the given classification
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CollectClassifiedEntityIds() As Dictionary(Of Long, Boolean)

        Dim _targetColumnDictionary As New Dictionary(Of Long, Boolean)

        ' The classification is fixed here rather than passed in, so every call collects the same
        ' set of tables.
        Dim hierarchyKey As String = Libraries.IFC2x3.Classifications.GetInheritanceHierarchyKey(GlobalDravarex.RELDECLARESEXPENSETYPEID)
        Dim ifcrelDeclaresClassification As Belritro.simplebim.Developer.Core.DataCube.Identification.ClassificationKey = Me._model.Cube.Classifications(hierarchyKey).Key
        For Each table As Belritro.simplebim.Developer.Core.DataCube.DataModel.Table In Me._model.Tables
            If table.Classifications.Contains(ifcrelDeclaresClassification) Then
                Dim entityId As Long = 0
                entityId = IfcEngine.sdaiGetEntity(Me._modelHandle, table.Name)
                ' Entries start False, and a duplicate entity ID throws as in
                ' AddClassificationColumns.
                _targetColumnDictionary.Add(entityId, False)
            End If
        Next
        Return _targetColumnDictionary
    End Function


    ''' <summary>
    ''' Maps the tables and columns, counts the model instances and sets the sizes of the shared geometry arrays
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub PrepareGeometryArrays()

        Dim hierarchyKey As String = Libraries.IFC2x3.Classifications.GetInheritanceHierarchyKey(StringResources.StringResources.GetString(46426))
        Dim classificationKey As Belritro.simplebim.Developer.Core.DataCube.Identification.ClassificationKey = Me._model.Cube.Classifications(hierarchyKey).Key

        Dim entityType As Long = 0
        Dim attrCount As Long = 0

        'Cycle through all instances in the model
        Dim instance As Long = IfcEngine.iterateOverInstances(Me._modelHandle, 0, entityType, attrCount)

        Dim entityId As Long = IfcEngine.sdaiGetEntity(Me._modelHandle, StringResources.StringResources.GetString(46450))

        ' Columns must be added before MapTablesAndColumns runs, so that the id, rawId and owner
        ' columns are included in the column-to-attribute map.
        Me._buildingStoreyFlags = Me.AddClassificationColumns()
        Me._entityFlags = Me.CollectClassifiedEntityIds()
        Me._tablesByEntityId = New Dictionary(Of Long, Belritro.simplebim.Developer.Core.DataCube.DataModel.Table)
        Me._attributeIdByColumn = New Dictionary(Of Belritro.simplebim.Developer.Core.DataCube.DataModel.ColumnBase, Long)
        Me.MapTablesAndColumns(Me._tablesByEntityId, Me._attributeIdByColumn)

        ' The first instance was fetched before the mapping, so the count starts here and stays 0
        ' when the model has no instances.
        Me._importedCount = 0

        While instance <> 0

            Me._importedCount += 1

            entityType = 0
            attrCount = 0
            ' The type and attribute count are reset before each call, so every step starts from
            ' zeroed values rather than those of the previous instance.
            instance = IfcEngine.iterateOverInstances(Me._modelHandle, instance, entityType, attrCount)

        End While

        ' With arrays skipped, the mapping and the instance count are still produced; only the
        ' shared buffers keep their previous sizes.
        If Me._skipArrays Then
            Exit Sub
        End If

        ' The product of MaxIndexCount and the import mode is a Long; CInt throws an
        ' OverflowException when it exceeds the Integer range.
        DataCube.ReferenceGeometry.SharedGeometryArrays.SetInstanceVerticesSize(CInt(CubeImport.ClassificationWriter.MaxIndexCount * Me._importMode))

        ' Three normal components per index, e.g. 300 indices give 900 slots.
        DataCube.ReferenceGeometry.SharedGeometryArrays.SetInstanceNormalsSize(CInt(CubeImport.ClassificationWriter.MaxIndexCount * 3))
        DataCube.ReferenceGeometry.SharedGeometryArrays.SetInstanceIndicesIntegerSize(CInt(CubeImport.ClassificationWriter.MaxIndexCount))

        ' Four slots per triangle of three indices, e.g. 300 indices give 400. The division yields
        ' a Double that CInt rounds, so 301 gives 401.
        DataCube.ReferenceGeometry.SharedGeometryArrays.SetInstanceIndicesIntegerHelperSize(CInt(CubeImport.ClassificationWriter.MaxIndexCount / 3 * 4))
        DataCube.ReferenceGeometry.SharedGeometryArrays.SetInstanceIndicesUIntegerSize(CInt(CubeImport.ClassificationWriter.MaxIndexCount))
        DataCube.ReferenceGeometry.SharedGeometryArrays.SetInstanceFacesIntegerSize(CInt(CubeImport.ClassificationWriter.FaceCount))

    End Sub

    ''' <summary>
    ''' Tests whether the given entity is contained in the entity set
    ''' </summary>
    ''' <param name="entityId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ContainsInstance(ByVal entityId As Long) As Boolean
        Return Me._entityHandles.Contains(entityId)
    End Function

    ''' <summary>
    ''' Tests whether the key of the given table is contained in the table key set
    ''' </summary>
    ''' <param name="table"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function HasTableKey(ByVal table As Belritro.simplebim.Developer.Core.DataCube.DataModel.Table) As Boolean
        Return Me._processedTableKeys.Contains(table.Key)
    End Function


    ''' <summary>
    ''' Collect the column info to classic attribute names to current entity
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub MapTablesAndColumns(ByRef tableEId As Dictionary(Of Long, Belritro.simplebim.Developer.Core.DataCube.DataModel.Table), ByRef columnAttrId As Dictionary(Of Belritro.simplebim.Developer.Core.DataCube.DataModel.ColumnBase, Long))

        For Each table As Belritro.simplebim.Developer.Core.DataCube.DataModel.Table In Me._model.Tables

            'get entity ID
            Dim classId As Long = 0
            classId = IfcEngine.sdaiGetEntity(Me._modelHandle, table.Name)

            ' A zero ID is skipped, so tables whose names are not entity types of the model are
            ' never mapped.
            If classId = 0 Then Continue For

            tableEId.Add(classId, table)

            For Each column As Belritro.simplebim.Developer.Core.DataCube.DataModel.ColumnBase In table.Columns
                Dim attrId As Long = 0
                attrId = IfcEngine.sdaiGetAttrDefinition(classId, column.Name)
                ' The attribute ID is stored as returned, with no check. A column seen twice makes
                ' Add throw.
                columnAttrId.Add(column, attrId)
            Next

        Next

    End Sub

    ''' <summary>
    ''' Function create the dictionary by entity ID vs. table
    ''' </summary>
    ''' <remarks></remarks>
    Private Function BuildTableMap() As Dictionary(Of Long, Belritro.simplebim.Developer.Core.DataCube.DataModel.Table)

        Dim _dicIdInstanceTable As New Dictionary(Of Long, Belritro.simplebim.Developer.Core.DataCube.DataModel.Table)

        For Each table As Belritro.simplebim.Developer.Core.DataCube.DataModel.Table In Me._model.Tables

            'get entity ID
            Dim classId As Long = 0
            classId = IfcEngine.sdaiGetEntity(Me._modelHandle, table.Name)

            ' As in MapTablesAndColumns, a zero ID is skipped, so tables whose names are not entity
            ' types of the model are never mapped.
            If classId = 0 Then Continue For

            _dicIdInstanceTable.Add(classId, table)

        Next

        Return _dicIdInstanceTable
    End Function

    ''' <summary>
    ''' The function tests, if given table is contained in the given product dictionary
    ''' </summary>
    ''' <param name="table"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ContainsProductTable(ByVal table As Belritro.simplebim.Developer.Core.DataCube.DataModel.Table, ByVal productDic As Dictionary(Of Belritro.simplebim.Developer.Core.DataCube.DataModel.Table, Boolean)) As Boolean
        If productDic.ContainsKey(table) Then
            Return True
        End If

        Return False

    End Function
    ''' <summary>
    ''' The function creates the 255 dictionaries of ID - similar geometry
    ''' Each dictionary gets an empty similar geometry dictionary for every collected entity ID and for the given coordinate definition ID
    ''' </summary>
    ''' <param name="triangulatedFaceSetDictionaries"></param>
    ''' <param name="pCoordDefId"></param>
    ''' <remarks></remarks>
    Private Sub InitializeSimilarityBuckets(ByRef triangulatedFaceSetDictionaries() As Dictionary(Of Long, Dictionary(Of Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.SimilarReferenceGeometry, Belritro.simplebim.Developer.Core.DataCube.Identification.ReferenceGeometryItemKey)), ByVal pCoordDefId As Long)


        ' Fills indices 0 to 254, so the passed array needs at least 255 elements. Each bucket
        ' gets its own new dictionaries, so no bucket shares state with another.
        For i As Integer = 0 To 254
            triangulatedFaceSetDictionaries(i) = New Dictionary(Of Long, Dictionary(Of DataCube.ReferenceGeometry.SimilarReferenceGeometry, DataCube.Identification.ReferenceGeometryItemKey))
            'initialize the intermediate dictionary
            For Each triangulatedFaceSetId As Long In Me._buildingStoreyFlags.Keys
                Dim geometrySet As New Dictionary(Of DataCube.ReferenceGeometry.SimilarReferenceGeometry, DataCube.Identification.ReferenceGeometryItemKey)
                triangulatedFaceSetDictionaries(i).Add(triangulatedFaceSetId, geometrySet)
            Next
            Dim coordGeometrySet As New Dictionary(Of DataCube.ReferenceGeometry.SimilarReferenceGeometry, DataCube.Identification.ReferenceGeometryItemKey)
            ' Add throws an ArgumentException when pCoordDefId is also one of the collected entity
            ' IDs.
            triangulatedFaceSetDictionaries(i).Add(pCoordDefId, coordGeometrySet)
        Next


    End Sub

End Class
End Namespace
