' Classifies instances read through the IFC engine and creates rows for them in the model's
' tables. ResolveTable maps an engine instance to its entity table by class name, and the filters
' build on that lookup. IsRelevantInstance and IsReferencedInstance combine the table's
' identities, the inheritance classification, _excludedNames and the _skippedStoreys line set with
' HasRecognizedName, which walks IsDecomposedBy relations. AddOrFindRow and AddDefaultRow add rows
' and set the key column for some entity kinds. LoadMeasurePoints turns coordinate lists into
' point rows shared by equal coordinates and records each one in RowsByLine under its P21 line.
Imports Belritro.simplebim.Developer
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.Libraries.IFC2x3
Imports Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex

Namespace IfcDataImport
Partial Friend Class DataCubeImporter
    Implements Core.Progress.IWithProgressReporting

    ''' <summary>
    ''' Looks up the entity table for an engine instance by its class name. It returns Nothing,
    ''' after reporting an error, when the engine has no class info for the instance; every caller
    ''' in this class tests for Nothing before using the result.
    ''' </summary>
    Private Function ResolveTable(ByVal instance As Long) As DataModel.Table
        Dim classInfo As Long
        Dim resolvedTable As DataModel.Table

        Dim className As String

        resolvedTable = Nothing
        ' A zero class info means the engine cannot type the instance, so there is no name to
        ' build a table key from.
        classInfo = IfcEngine.engiGetInstanceClassInfo(instance)
        If classInfo = 0 Then
            Core.Application.ReportError(Core.Localization.IFC2x3.Localization.DravarexMissingClass)
            Return Nothing
        End If

        className = String.Empty
        resolvedTable = Nothing

        ' The class name comes back as an ANSI pointer and is turned into a string before being
        ' turned into the entity identity key that indexes _model.Tables.
        Return _model.Tables.Item(Identities.GetEntityIdentityKey(CubeImport.ClassificationWriter.AnsiPointerToString(classInfo)))

    End Function

    ''' <summary>
    ''' True only when the table carries the inheritance classification key; identities are not
    ''' checked here.
    ''' </summary>
    Private Function HasTargetClassification(ByVal entityTable As DataModel.Table) As Boolean

        If entityTable.Classifications.Contains(_inheritanceClassificationKey) Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' An unresolved table gives False here, while IsReferencedInstance gives True for the same
    ''' case, so the two filters are not simple negations of each other.
    ''' </summary>
    Private Function IsRelevantInstance(ByVal instance As Long) As Boolean
        Dim entityTable As DataModel.Table

        entityTable = Nothing
        entityTable = ResolveTable(instance)
        If entityTable Is Nothing Then
            Return False
        End If

        ' Shape representations whose P21 line is in _skippedStoreys are dropped before any
        ' classification test.
        If entityTable.Identities.Contains(Identities.GetEntityIdentityKey(Core.Localization.IFC2x3.Localization.IfcShapeRepresentation)) AndAlso _skippedStoreys.ContainsKey(IfcEngine.internalGetP21Line(instance)) Then
            Return False
        End If

        ' Tables with neither the inheritance classification nor the building-element identity are
        ' kept only when they carry the identity built from string resource 41776. They return
        ' before the excluded-name and decomposition tests.
        If Not entityTable.Classifications.Contains(_inheritanceClassificationKey) Then
            If Not entityTable.Identities.Contains(Identities.GetEntityIdentityKey(Core.Localization.IFC2x3.Localization.IfcBuildingElement)) Then
                If entityTable.Identities.Contains(Identities.GetEntityIdentityKey(StringResources.StringResources.GetString(41776))) Then
                    Return True
                End If
                Return False
            End If
        End If

        If _excludedNames.ContainsKey(entityTable.Name) Then
            Return False
        End If
        ' An instance that passed the earlier tests is relevant only when HasRecognizedName finds
        ' no skipped aggregate below it.
        If Not HasRecognizedName(instance) Then
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' Keeps classified or shape-representation tables unless their name is excluded. Returning
    ''' Nothing from a Boolean function yields False, so any other table is rejected.
    ''' </summary>
    Private Function ShouldKeepTable(ByRef entityTable As DataModel.Table) As Boolean

        If entityTable.Classifications.Contains(_inheritanceClassificationKey) OrElse entityTable.Identities.Contains(Identities.GetEntityIdentityKey(Core.Localization.IFC2x3.Localization.IfcShapeRepresentation)) Then
            If Not _excludedNames.ContainsKey(entityTable.Name) Then
                Return True
            End If
            Return False
        End If

        If Not entityTable.Identities.Contains(Identities.GetEntityIdentityKey(Core.Localization.IFC2x3.Localization.IfcShapeRepresentation)) Then
            Return Nothing
        End If

        Return True

    End Function

    ''' <summary>
    ''' Returns True for anything that cannot be resolved, is a skipped aggregate, or has an
    ''' excluded table name; otherwise the decomposition search decides.
    ''' </summary>
    Private Function IsReferencedInstance(ByVal instance As Long) As Boolean
        Dim entityTable As DataModel.Table

        entityTable = Nothing
        entityTable = ResolveTable(instance)
        If entityTable Is Nothing Then
            Return True
        End If

        If entityTable.Identities.Contains(Identities.GetEntityIdentityKey(Core.Localization.IFC2x3.Localization.IfcAggregate)) Then
            If _skippedStoreys.ContainsKey(IfcEngine.internalGetP21Line(instance)) Then
                Return True
            End If
        End If

        If _excludedNames.ContainsKey(entityTable.Name) Then
            Return True
        End If

        Return HasRecognizedName(instance)

    End Function

    ''' <summary>
    ''' An unresolved table counts as recognized, which makes IsRelevantInstance return False for
    ''' it.
    ''' </summary>
    Private Function HasRecognizedName(ByVal instance As Long) As Boolean
        Dim entityTable As DataModel.Table

        entityTable = ResolveTable(instance)

        If Nothing Is entityTable Then
            Return True
        End If

        If entityTable.Identities.Contains(Identities.GetEntityIdentityKey(Core.Localization.IFC2x3.Localization.IfcBuildingElement)) Then
            Dim globalIdValue As Long
            ' For building elements the GlobalId attribute is read into a local value.
            IfcEngine.sdaiGetAttrBN(instance, Core.Localization.IFC2x3.Localization.GlobalId, IfcEngine.sdaiINSTANCE, globalIdValue)
        End If

        ' The flat check of direct children runs first; the recursive walk runs only when no
        ' direct child is a skipped aggregate.
        If ContainsMappedElement(instance) Then
            Return True
        Else
            Return ContainsMappedElementRecursive(instance)
        End If

    End Function

    ''' <summary>
    ''' Looks only one level down. Each IsDecomposedBy relation has its RelatedObjects attribute
    ''' read as a single instance. The result is True when that object's class name is IfcAggregate
    ''' and its P21 line is in _skippedStoreys.
    ''' </summary>
    Private Function ContainsMappedElement(ByVal instance As Long) As Boolean
        Dim index, count, classInfo, relations As Long
        Dim attributeName As String

        index = 0
        classInfo = 0
        IfcEngine.sdaiGetAttrBN(instance, Core.Localization.IFC2x3.Localization.IsDecomposedBy, IfcEngine.sdaiAGGR, relations)
        ' A zero aggregate handle means the instance has no decomposition, so there is nothing to
        ' count.
        If (relations <> 0) Then
            count = IfcEngine.sdaiGetMemberCount(relations)
        Else
            Return False
        End If

        While index < count
            Dim relation As Long
            IfcEngine.engiGetAggrElement(relations, index, IfcEngine.sdaiINSTANCE, relation)
            If (relation <> 0) Then
                Dim relatedObject As Long
                attributeName = Core.Localization.IFC2x3.Localization.RelatedObjects
                IfcEngine.sdaiGetAttrBN(relation, attributeName, IfcEngine.sdaiINSTANCE, relatedObject)
                classInfo = 0
                classInfo = IfcEngine.engiGetInstanceClassInfo(relatedObject)
                If (classInfo <> 0) Then
                    If CubeImport.ClassificationWriter.AnsiPointerToString(classInfo) = Core.Localization.IFC2x3.Localization.IfcAggregate Then
                        If _skippedStoreys.ContainsKey(IfcEngine.internalGetP21Line(relatedObject)) Then
                            Return True
                        End If
                    End If
                End If
            End If
            index += 1
        End While

        Return False
    End Function

    ''' <summary>
    ''' Same walk as ContainsMappedElement, but a related object that is not an aggregate is
    ''' searched in turn. That object's result is returned at once, so relations after it in this
    ''' loop are not visited. The recursion depth follows the depth of the decomposition.
    ''' </summary>
    Private Function ContainsMappedElementRecursive(ByVal instance As Long) As Boolean
        Dim index, count, classInfo, relations As Long
        Dim attributeName As String

        index = 0
        classInfo = 0
        IfcEngine.sdaiGetAttrBN(instance, Core.Localization.IFC2x3.Localization.IsDecomposedBy, IfcEngine.sdaiAGGR, relations)
        If (relations <> 0) Then
            count = IfcEngine.sdaiGetMemberCount(relations)
        Else
            Return False
        End If

        While index < count
            Dim relation As Long
            IfcEngine.engiGetAggrElement(relations, index, IfcEngine.sdaiINSTANCE, relation)
            If (relation <> 0) Then
                Dim relatedObject As Long
                attributeName = Core.Localization.IFC2x3.Localization.RelatedObjects
                IfcEngine.sdaiGetAttrBN(relation, attributeName, IfcEngine.sdaiINSTANCE, relatedObject)
                classInfo = 0
                classInfo = IfcEngine.engiGetInstanceClassInfo(relatedObject)
                If (classInfo <> 0) Then
                    If CubeImport.ClassificationWriter.AnsiPointerToString(classInfo) = Core.Localization.IFC2x3.Localization.IfcAggregate Then
                        If _skippedStoreys.ContainsKey(IfcEngine.internalGetP21Line(relatedObject)) Then
                            Return True
                        End If
                    Else
                        Return ContainsMappedElementRecursive(relatedObject)
                    End If
                End If
            End If
            index += 1
        End While

        Return False
    End Function

    ''' <summary>
    ''' Always adds a new row for the actor; no existing row is looked up. Opening elements are
    ''' placed in the IfcFeatureElement table, not in their own table, with the representation
    ''' constant in the key column.
    ''' </summary>
    Private Function AddOrFindRow(ByVal entityTable As DataModel.Table, ByVal actor As Identification.ActorKey) As DataModel.Row
        Dim newRow As DataModel.Row

        If entityTable.Identities.Contains(Identities.GetEntityIdentityKey(Core.Localization.IFC2x3.Localization.IfcOpeningElement)) Then
            newRow = _model.Tables.Item(Identities.GetEntityIdentityKey(Core.Localization.IFC2x3.Localization.IfcFeatureElement)).Rows.Add(actor)
            newRow.Cells.Add(_keyColumn.Key, Core.Localization.IFC2x3.Localization.http___www_fzk_de_iai_projekte_vapro_definitions_1_0__1_0_UO_Type_constant___Representa)
        ElseIf entityTable.Identities.Contains(Identities.GetEntityIdentityKey(Core.Localization.IFC2x3.Localization.IfcWall)) Then
            newRow = entityTable.Rows.Add(actor)
            ' Walls get their key-column value from string resource 42310.
            newRow.Cells.Add(_keyColumn.Key, StringResources.StringResources.GetString(42310))
        Else
            newRow = entityTable.Rows.Add(actor)

        End If

        Return newRow

    End Function

    ''' <summary>
    ''' Adds a row with no actor. The row goes to the IfcOpeningElement table with the opening
    ''' constant for openings. Building elements get the key from string resource 42466, and other
    ''' tables get a bare row.
    ''' </summary>
    Private Function AddDefaultRow(ByVal entityTable As DataModel.Table) As DataModel.Row
        Dim newRow As DataModel.Row

        If entityTable.Identities.Contains(Identities.GetEntityIdentityKey(Core.Localization.IFC2x3.Localization.IfcOpeningElement)) Then
            newRow = _model.Tables.Item(Identities.GetEntityIdentityKey(Core.Localization.IFC2x3.Localization.IfcOpeningElement)).Rows.Add()
            newRow.Cells.Add(_keyColumn.Key, Core.Localization.IFC2x3.Localization.http___www_fzk_de_iai_projekte_vapro_definitions_1_0__1_0_UO_Type_constant___Opening)
            entityTable = _model.Tables.Item(Identities.GetEntityIdentityKey(Core.Localization.IFC2x3.Localization.IfcOpeningElement))
        ElseIf entityTable.Identities.Contains(Identities.GetEntityIdentityKey(Core.Localization.IFC2x3.Localization.IfcBuildingElement)) Then
            newRow = entityTable.Rows.Add()
            newRow.Cells.Add(_keyColumn.Key, StringResources.StringResources.GetString(42466))
        Else
            newRow = entityTable.Rows.Add()

        End If

        Return newRow

    End Function

    Private Sub LoadMeasurePoints(ByVal instance As Long)
        Dim pointNumber, index, count As Long
        Dim valuesAggregate As Long
        Dim lineNumber As Long
        Dim measureValues As DataModel.CellValues.MeasureValueList
        Dim pointKey As Geometry.Point3DDouble

        ' The counter is increased before the empty check, so the warning number is the 1-based
        ' position of this call, empty points included.
        ObjectCount += 1

        If instance = 0 Then
            pointNumber = ObjectCount
            Core.Application.ReportWarning(Core.Localization.IFC2x3.Localization.WarningEmptyPoint & pointNumber.ToString)
            Return
        End If

        lineNumber = IfcEngine.internalGetP21Line(instance)

        index = 0
        count = 0
        ' The attribute read has the same name as the measure column, so the column's name must
        ' match the engine attribute.
        IfcEngine.sdaiGetAttrBN(instance, _measureColumn.Name, IfcEngine.sdaiAGGR, valuesAggregate)
        count = IfcEngine.sdaiGetMemberCount(valuesAggregate)
        measureValues = New DataModel.CellValues.MeasureValueList(CInt(count))

        While index < count
            Dim itemValue As Double = 0
            IfcEngine.engiGetAggrElement(valuesAggregate, index, IfcEngine.sdaiREAL, itemValue)
            measureValues.AddItem(itemValue)
            index += 1
        End While
        pointKey = Nothing

        ' Only 2 or 3 values form a point key; any other count leaves pointKey Nothing, and
        ' neither a row nor a line mapping is recorded.
        If count = 2 Then
            pointKey = New Geometry.Point3DDouble(measureValues.Items(0).Value, measureValues.Items(1).Value)
        ElseIf count = 3 Then
            pointKey = New Geometry.Point3DDouble(measureValues.Items(0).Value, measureValues.Items(1).Value, measureValues.Items(2).Value)
        End If

        If pointKey IsNot Nothing Then
            Dim pointRow As DataModel.Row
            ' The first occurrence of a coordinate creates the row and stores the whole value
            ' list; later occurrences only add their line to RowsByLine.
            If Not _pointRowIndex.ContainsKey(pointKey) Then

                pointRow = _pointTable.Rows.Add()
                pointRow.Cells.Add(_measureColumn.Key, measureValues)
                RowsByLine.Add(lineNumber, pointRow)
                _pointRowIndex.Add(pointKey, pointRow)
            Else
                RowsByLine.Add(lineNumber, _pointRowIndex.Item(pointKey))
            End If
        End If

    End Sub

End Class
End Namespace
