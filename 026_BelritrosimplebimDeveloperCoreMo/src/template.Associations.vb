' Copies material, manufacturer, classification-reference and physical data from rows linked to
' model objects into flat columns on the objects' own tables. Apply runs two passes in a fixed
' order. The first visits every row of the selected tables and reads each row's links into that
' same row. The second follows the "naam_fabrikant" reference lists and writes what the referenced
' rows yield into the referring row, using the type variants of the columns. Both passes go
' through AttachMaterial, which dispatches to the Attach helpers; those find or create columns and
' add cells, so later writes see the cells and columns that earlier writes made.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.Units
Imports Belritro.simplebim.Developer.Core.Libraries
Imports Belritro.simplebim.Developer.Core.DataCube.Query
Public Class AssociationsTemplate

    Private classification As Belritro.simplebim.Developer.Core.DataCube.Identification.SemanticClassification


#Region "MAIN STRUCTURE"


    ''' <summary>
    ''' Runs the per-row pass before the reference-list pass, so cells written by the first pass
    ''' already exist when the second pass checks Cells.Contains.
    ''' </summary>
    Public Sub Apply(ByVal modelView As DataCube.DataModelView.ModelView)
        AssociationsObjectPattern2(modelView.Model)
        AssociationsObjectPattern_GetMaterials(modelView.Model)
    End Sub


    ''' <summary>
    ''' Same two passes in the same order as Apply, but it takes the Model directly instead of a
    ''' view.
    ''' </summary>
    Friend Sub AssociationsObjectPattern1(ByVal model As Model)
        AssociationsObjectPattern2(model)
        AssociationsObjectPattern_GetMaterials(model)
    End Sub


    ''' <summary>
    ''' Selects tables by classification or identity and passes each row to AttachMaterial as both
    ''' source and target, with isType False, so only the non-type flat columns are used.
    ''' </summary>
    Private Sub AssociationsObjectPattern2(ByVal model As Model)
        Dim inheritanceKey As String
        inheritanceKey = Libraries.IFC2x3.Classifications.GetInheritanceHierarchyKey("")
        Dim classificationKey As ClassificationKey
        classificationKey = model.Cube.Classifications(inheritanceKey).Key

        Dim entityIdentity As SemanticIdentity = model.Cube.Identities(Libraries.IFC2x3.Identities.GetEntityIdentityKey(""))
        Dim profileIdentity As SemanticIdentity = model.Cube.Identities(Libraries.IFC2x3.Identities.GetEntityIdentityKey("011411_Houtprofielen"))
        Dim materialIdentity As SemanticIdentity = model.Cube.Identities(Libraries.IFC2x3.Identities.GetEntityIdentityKey(""))
        For Each t As Table In model.Tables
            ' Empty tables are skipped before the identity checks are done.
            If t.IsEmpty Then Continue For
            ' A table qualifies if it carries the inheritance classification or any one of the
            ' three entity identities; one match is enough.
            If Not (t.Classifications.Contains(classificationKey) OrElse t.Identities.Contains(entityIdentity.Key) OrElse t.Identities.Contains(profileIdentity.Key) OrElse t.Identities.Contains(materialIdentity.Key)) Then
                Continue For
            End If

            For Each r As Row In t.Rows
                ' Source and target are the same row here, so whatever the row links to is
                ' flattened onto that row.
                AttachMaterial(model, t, r, r, False)
            Next
        Next
    End Sub


    ''' <summary>
    ''' For each table with the inheritance classification, reads the reference list in the
    ''' "naam_fabrikant" jump column. Each referenced row whose table has the classification is used
    ''' as the source. Results go onto the referring row r with isType True.
    ''' </summary>
    Private Sub AssociationsObjectPattern_GetMaterials(ByVal model As Model)
        Dim classificationKey As ClassificationKey = model.Cube.Classifications(Libraries.IFC2x3.Classifications.GetInheritanceHierarchyKey("")).Key
        Dim nFabrikant As String = Libraries.IFC2x3.Identities.GetJumpAttributeIdentityKey("", "naam_fabrikant")
        For Each t As Table In model.Tables
            If t.Classifications.Contains(classificationKey) Then
                Dim col As ColumnBase = t.Columns(nFabrikant)
                ' Tables without the column, or whose column holds no values, are passed over
                ' without visiting their rows.
                If col IsNot Nothing Then
                    If col.HasValues Then
                        For Each r As Row In t.Rows
                            ' The cast expects the cell to hold a ReferenceValueList. A Nothing
                            ' value makes the row contribute nothing.
                            Dim rvl As DataModel.CellValues.ReferenceValueList = CType(r.Cells(col.Key).Value, DataModel.CellValues.ReferenceValueList)
                            If rvl IsNot Nothing Then
                                For Each ref As DataModel.CellValues.ReferenceValue In rvl
                                    ' Each reference is resolved through its table key and then
                                    ' its row key within that table.
                                    Dim t2 As Table = model.Tables(ref.TableKey)
                                    Dim r2 As Row = t2.Rows(ref.RowKey)
                                    If t2.Classifications.Contains(Libraries.IFC2x3.Classifications.GetInheritanceHierarchyKey("")) Then
                                        ' r.Table, not t2, is passed, so the profile check and the
                                        ' new columns belong to the referring row's table.
                                        AttachMaterial(model, r.Table, r2, r, True)
                                    End If
                                Next
                            End If
                        Next
                    End If
                End If
            End If
        Next
    End Sub

#End Region

    ''' <summary>
    ''' Flattens the rows linked from sourceRow onto targetRow. For profile tables it first finds or
    ''' creates a flat profile string column. It then walks each referenced row and picks one
    ''' handler from the identity of that row's table: a classification reference, a flat material
    ''' string, or physical properties.
    ''' </summary>
    Private Sub AttachMaterial(ByVal model As Model, ByVal table As Table, ByVal sourceRow As Row, ByVal targetRow As Row, ByVal isType As Boolean)

        Dim referredRows As Query.RowCollection = Nothing
        Dim rowMaterialColumn1 As DataModel.ColumnBase = Nothing
        Dim flatMAterialColumn As String = String.Empty
        ' rowMaterialColumn1 stays Nothing for non-profile tables; it is only read in the branch
        ' guarded by flatMAterial.
        Dim flatMAterial As Boolean = IsProfileTabel(table)
        Dim traceidentity As SemanticIdentity
        Dim relatingMaterial As Row = Nothing
        Dim material As String = String.Empty
        If flatMAterial Then
            If isType Then
                flatMAterialColumn = Libraries.IFC2x3.Identities.GetFlatProfileIdentityKeyForType("")
                ' An existing column is reused and a missing one is created from a trace identity.
                ' DirectCast throws if the existing column is not a StringColumn.
                If table.Columns.Contains(flatMAterialColumn) Then
                    rowMaterialColumn1 = DirectCast(table.Columns(flatMAterialColumn), StringColumn)
                Else
                    traceidentity = Libraries.IFC2x3.Identities.GetFlatProfileIdentityForType(table.Name, "", model)
                    rowMaterialColumn1 = DirectCast(table.Columns.Add(traceidentity, ColumnType.String, AggregationType.None), StringColumn)
                End If
            Else
                ' This is the non-type key variant. It is used when the row is flattened onto
                ' itself.
                flatMAterialColumn = Libraries.IFC2x3.Identities.GetFlatProfileIdentityKey("")
                If Not table.Columns.Contains(flatMAterialColumn) Then
                    traceidentity = Libraries.IFC2x3.Identities.GetFlatProfileIdentity(table.Name, "", model)
                    rowMaterialColumn1 = DirectCast(table.Columns.Add(traceidentity, ColumnType.String, AggregationType.None), StringColumn)
                Else
                    rowMaterialColumn1 = DirectCast(table.Columns(flatMAterialColumn), StringColumn)
                End If
            End If
        End If

        ' If sourceRow has no referenced rows, nothing is written and no column other than the
        ' profile column is touched.
        If sourceRow.Helper.TryGetReferencedRows("", referredRows) Then
            For Each referredRow2 As Row In referredRows
                Dim text As String = String.Empty
                Dim name As String = String.Empty
                ' The referenced row's own string becomes name, which
                ' AttachClassificationReference falls back to when no manufacturer is found.
                If referredRow2.Helper.TryGetString("", text) Then
                    name = text
                End If
                ' The branches are tested in order and only the first match runs, so each
                ' referenced row feeds at most one handler.
                If referredRow2.Table.Identities.Contains(Libraries.IFC2x3.Identities.GetEntityIdentityKey("")) Then
                    Dim relatedRow As Row = Nothing
                    If referredRow2.Helper.TryGetReferencedRow("", relatedRow) Then
                        If relatedRow.Table.Identities.Contains(Libraries.IFC2x3.Identities.GetEntityIdentityKey("")) Then
                            AttachClassificationReference(targetRow, relatedRow, name, isType, model)
                        End If
                    End If
                ElseIf flatMAterial AndAlso referredRow2.Table.Identities.Contains(Libraries.IFC2x3.Identities.GetEntityIdentityKey("")) Then
                    relatingMaterial = Nothing
                    material = String.Empty
                    If referredRow2.Helper.TryGetReferencedRow("", relatingMaterial) Then
                        If TryGetMaterial(relatingMaterial, material) Then
                            ' The first material found for a row is kept. A later one only raises
                            ' a warning and does not overwrite it.
                            If Not targetRow.Cells.Contains(rowMaterialColumn1.Key) Then
                                targetRow.Cells.Add(rowMaterialColumn1.Key, material)
                            Else
                                Application.ReportWarning("Cell is already exist: " & material)
                            End If
                        End If
                    End If
                ElseIf referredRow2.Table.Identities.Contains(Libraries.IFC2x3.Identities.GetEntityIdentityKey("")) Then
                    Dim objectRow As Row = Nothing
                    ' The referenced row's own link gives the object whose properties are copied.
                    If referredRow2.Helper.TryGetReferencedRow("", objectRow) Then
                        AttachPhysicalProperties(targetRow, objectRow, isType, model)
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Reads manufacturer, code and description from the row that sourceRow links to. Up to two
    ''' strings taken from sourceRow are written into flat columns whose keys include the
    ''' manufacturer, so different manufacturers get separate columns.
    ''' </summary>
    Private Sub AttachClassificationReference(ByVal targetRow As Row, ByVal sourceRow As Row, ByVal name As String, ByVal isType As Boolean, ByVal model As Model)
        Dim relatingMaterial As Row = Nothing
        Dim missingColumns3 As ColumnBase = Nothing
        Dim manufacturer As String = String.Empty
        Dim code As String = String.Empty
        Dim relatingName As String = String.Empty
        Dim description As String = String.Empty
        Dim pipeLevel As String = String.Empty
        Dim pipeStandard As String = String.Empty
        Dim concatString As String = String.Empty
        Dim table As Table = targetRow.Table
        Dim traceIdentity As IdentityBase
        Dim flatNAam_fabrikant As String
        Dim flatMaterial As String

        ' code and description stay empty when their lookups fail, and they are still passed on to
        ' the identity builders.
        If sourceRow.Helper.TryGetReferencedRow("", relatingMaterial) Then
            If relatingMaterial.Helper.TryGetString("", relatingName) Then
                manufacturer = relatingName
            End If
            relatingMaterial.Helper.TryGetString("", code)
            relatingMaterial.Helper.TryGetString("", description)
        End If

        ' Fallback order for manufacturer: the linked row's name, then the name argument, then a
        ' fixed literal.
        If manufacturer Is String.Empty Then
            If name Is String.Empty Then
                manufacturer = ""
            Else
                manufacturer = name
            End If
        End If

        ' The type variant builds its keys from the named parts "naam_fabrikant" and
        ' "materiaal_omschrijving" plus the manufacturer.
        If isType Then
            flatNAam_fabrikant = Libraries.IFC2x3.Identities.GetFlatClassificationReferenceIdentityKeyForType("naam_fabrikant", manufacturer)
            flatMaterial = Libraries.IFC2x3.Identities.GetFlatClassificationReferenceIdentityKeyForType("materiaal_omschrijving", manufacturer)
        Else
            flatNAam_fabrikant = Libraries.IFC2x3.Identities.GetFlatClassificationReferenceIdentityKey("", manufacturer)
            flatMaterial = Libraries.IFC2x3.Identities.GetFlatClassificationReferenceIdentityKey("", manufacturer)
        End If

        ' A column is created only when there is a value to write, so a missing value leaves the
        ' table's columns as they are.
        If sourceRow.Helper.TryGetString("", pipeStandard) Then
            If Not table.Columns.Contains(flatNAam_fabrikant) Then
                If isType Then
                    traceIdentity = Libraries.IFC2x3.Identities.GetFlatClassificationReferenceIdentityForType(table.Name, "", manufacturer, name, code, description, relatingName, model)
                Else
                    traceIdentity = Libraries.IFC2x3.Identities.GetFlatClassificationReferenceIdentity(table.Name, "", manufacturer, name, code, description, relatingName, model)
                End If
                ' The new column takes its key from the trace identity. Later calls find it
                ' through Contains, as long as that key equals flatNAam_fabrikant.
                missingColumns3 = table.Columns.Add(traceIdentity, ColumnType.String)
            Else
                missingColumns3 = table.Columns(flatNAam_fabrikant)
            End If
            ' If the row already holds a string under this key, the new value is appended after a
            ' space. For example, "A" and "B" give "A B", and a warning names the manufacturer.
            If targetRow.Helper.TryGetString(flatNAam_fabrikant, concatString) Then
                targetRow.Cells.Add(missingColumns3.Key, concatString & " " & pipeStandard)
                Application.ReportWarning("Cell exist: " & manufacturer)
            Else
                targetRow.Cells.Add(missingColumns3.Key, pipeStandard)
            End If
        End If

        ' The second value follows the same find-or-create and append steps, using the
        ' flatMaterial key.
        If sourceRow.Helper.TryGetString("", pipeLevel) Then
            If Not table.Columns.Contains(flatMaterial) Then
                If isType Then
                    traceIdentity = Libraries.IFC2x3.Identities.GetFlatClassificationReferenceIdentityForType(table.Name, "", manufacturer, name, code, description, relatingName, model)
                Else
                    traceIdentity = Libraries.IFC2x3.Identities.GetFlatClassificationReferenceIdentity(table.Name, "", manufacturer, name, code, description, relatingName, model)
                End If
                missingColumns3 = table.Columns.Add(traceIdentity, ColumnType.String)
            Else
                missingColumns3 = table.Columns(flatMaterial)
            End If
            If targetRow.Helper.TryGetString(flatMaterial, concatString) Then
                targetRow.Cells.Add(missingColumns3.Key, concatString & " " & pipeLevel)
                Application.ReportWarning("Cell exist: " & manufacturer)
            Else
                targetRow.Cells.Add(missingColumns3.Key, pipeLevel)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns False and leaves material unchanged when the row has no string for the lookup key.
    ''' </summary>
    Private Function TryGetMaterial(ByVal row As Row, ByRef material As String) As Boolean
        Dim text As String
        text = String.Empty
        If row.Helper.TryGetString("", text) Then
            material = text
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' True when the table has an IfcMember, IfcPlate or IfcBeam identity. AttachMaterial then
    ''' prepares the flat profile column.
    ''' </summary>
    Private Function IsProfileTabel(ByVal table As Table) As Boolean
        If table.Identities.Contains(Libraries.IFC2x3.Identities.GetEntityIdentityKey(Libraries.IFC2x3.Identities.IfcEntityNameEnum.IfcMember)) Then
            Return True
        End If
        If table.Identities.Contains(Libraries.IFC2x3.Identities.GetEntityIdentityKey(Libraries.IFC2x3.Identities.IfcEntityNameEnum.IfcPlate)) Then
            Return True
        End If
        If table.Identities.Contains(Libraries.IFC2x3.Identities.GetEntityIdentityKey(Libraries.IFC2x3.Identities.IfcEntityNameEnum.IfcBeam)) Then
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' Chooses one branch from the identity of the source row's table; only the first match runs.
    ''' Each branch gathers text or a number from linked rows and writes it to a column from
    ''' GetMaterialColumn. Most branches keep an existing cell and report a warning instead of
    ''' overwriting it.
    ''' </summary>
    Private Sub AttachPhysicalProperties(ByRef targetRow As Row, ByVal sourceRow As Row, ByVal isType As Boolean, ByVal model As Model)
        Dim text As String = String.Empty
        Dim rowMaterialColumn As DataModel.ColumnBase = Nothing
        Dim table As Table = sourceRow.Table
        Dim area As Double

        ' The IfcSlab branch does three things: it copies the manufacturer, the joined material
        ' names and the summed measure.
        If table.Identities.Contains(Libraries.IFC2x3.Identities.GetEntityIdentityKey(Libraries.IFC2x3.Identities.IfcEntityNameEnum.IfcSlab)) Then
            AttachManufacturer(targetRow, sourceRow, isType, model)
            If TryGetMaterialNames(sourceRow, text) Then
                ' The identity name and the short name passed here set both the column's key and
                ' its identity.
                rowMaterialColumn = GetMaterialColumn(targetRow.Table, "Item_Physical_Object:Gewicht", "Weight", isType, model)
                If Not targetRow.Cells.Contains(rowMaterialColumn.Key) Then
                    targetRow.Cells.Add(rowMaterialColumn.Key, text)
                Else
                    Application.ReportWarning("Cell exist: " & text)
                End If
            End If
            ' "Width" is the only name for which GetMaterialColumn makes a length column, so the
            ' sum is stored as a MeasureValue rather than as text.
            If TryGetMeasureSum(sourceRow, model, area) Then
                rowMaterialColumn = GetMaterialColumn(targetRow.Table, "Item_Physical_Object:Breedte", "Width", isType, model)
                targetRow.Cells.Add(rowMaterialColumn.Key, New DataModel.CellValues.MeasureValue(area))
            End If
        ElseIf table.Identities.Contains(Libraries.IFC2x3.Identities.GetEntityIdentityKey("")) Then
            ' The property-set branch joins strings reached through two links.
            If TryGetPropertySetNames(sourceRow, model, text) Then
                rowMaterialColumn = GetMaterialColumn(targetRow.Table, "Item_Physical_Object:GUID_Globally_Unique_Identifier_IFC", "GUID", isType, model)
                If Not targetRow.Cells.Contains(rowMaterialColumn.Key) Then
                    targetRow.Cells.Add(rowMaterialColumn.Key, text)
                Else
                    Application.ReportWarning("Cell exist: " & text)
                End If
            End If
        ElseIf table.Identities.Contains(Libraries.IFC2x3.Identities.GetEntityIdentityKey("")) Then
            If TryGetReferencedName(sourceRow, model, text) Then
                rowMaterialColumn = GetMaterialColumn(targetRow.Table, "Item_Physical_Object:Dikte", "Thickness", isType, model)
                If Not targetRow.Cells.Contains(rowMaterialColumn.Key) Then
                    targetRow.Cells.Add(rowMaterialColumn.Key, text)
                Else
                    Application.ReportWarning("Cell exist: " & text)
                End If
            End If
        ElseIf table.Identities.Contains(Libraries.IFC2x3.Identities.GetEntityIdentityKey(Libraries.IFC2x3.Identities.IfcEntityNameEnum.IfcColumn)) Then
            ' Several directly referenced strings are joined with " # " before being written.
            If TryGetReferencedNames(sourceRow, model, text) Then
                rowMaterialColumn = GetMaterialColumn(targetRow.Table, "Item_Physical_Product_Object:Objectcategorie", "Beschikbare_Ontwerpoplossing:Omschrijving", isType, model)
                If Not targetRow.Cells.Contains(rowMaterialColumn.Key) Then
                    targetRow.Cells.Add(rowMaterialColumn.Key, text)
                Else
                    Application.ReportWarning("Cell exist: " & text)
                End If
            End If
        ElseIf table.Identities.Contains(Libraries.IFC2x3.Identities.GetEntityIdentityKey(Libraries.IFC2x3.Identities.IfcEntityNameEnum.IfcDoor)) AndAlso sourceRow.Helper.TryGetString("", text) Then
            rowMaterialColumn = GetMaterialColumn(targetRow.Table, "Item_Physical_Object:Hoogte", "Height", isType, model)
            If Not targetRow.Cells.Contains(rowMaterialColumn.Key) Then
                targetRow.Cells.Add(rowMaterialColumn.Key, text)
            Else
                Application.ReportWarning("Cell exist: " & text)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Follows row to proxy, then to a list, then each item to a further row, and appends that
    ''' row's string to names. names is ByRef, so text already present on entry counts toward the
    ''' result. The result is True whenever names ends up non-empty, even when a lookup fails early.
    ''' </summary>
    Private Function TryGetMaterialNames(ByVal row As Row, ByRef names As String) As Boolean
        Dim relatedRow As Row
        Dim rowList2 As Query.RowCollection
        Dim proxy As Row = Nothing
        If Not row.Helper.TryGetReferencedRow("", proxy) Then
            Return Not String.IsNullOrEmpty(names)
        End If
        rowList2 = Nothing
        If Not proxy.Helper.TryGetReferencedRows("", rowList2) Then
            Return Not String.IsNullOrEmpty(names)
        End If
        ' Items without a link, or whose linked row has no string, are skipped, and the walk
        ' continues with the rest.
        For Each relatedRow In rowList2
            Dim proxy3 As Row = Nothing
            If relatedRow.Helper.TryGetReferencedRow("", proxy3) Then
                Dim materialstring2 As String = Nothing
                If proxy3.Helper.TryGetString("", materialstring2) Then
                    If Not String.IsNullOrEmpty(names) Then
                        names = String.Format("", names, materialstring2)
                    Else
                        names = materialstring2
                    End If
                End If
            End If
        Next
        Return Not String.IsNullOrEmpty(names)
    End Function

    ''' <summary>
    ''' Resets total to zero, then adds every measure value under the nVLOERDIKTE identity across
    ''' the rows reached through proxy2's list. For example, 0.1 and 0.05 give 0.15 and True. A zero
    ''' or negative sum returns False.
    ''' </summary>
    Private Function TryGetMeasureSum(ByVal row As Row, ByVal model As Model, ByRef total As Double) As Boolean
        Dim rowList2 As Query.RowCollection
        Dim proxy2 As Row
        Dim nVLOERDIKTE As IdentityBase
        Dim materialValue As DataModel.CellValues.MeasureValue
        proxy2 = Nothing
        rowList2 = Nothing
        materialValue = Nothing
        nVLOERDIKTE = model.Cube.Identities("")
        total = 0
        ' Because of AndAlso, the list is read only when the first link exists. Otherwise total
        ' stays at zero.
        If row.Helper.TryGetReferencedRow("", proxy2) AndAlso proxy2.Helper.TryGetReferencedRows("", rowList2) Then
            Dim proxy4 As Row
            For Each proxy4 In rowList2
                If proxy4.Helper.TryGetMeasureValue(nVLOERDIKTE, materialValue) Then
                    total = (total + materialValue.Value)
                End If
            Next
        End If
        Return (total > 0)
    End Function

    ''' <summary>
    ''' Joins with " # " the strings of rows reached through each listed row's link. For example,
    ''' "A" then "B" gives "A # B". Listed rows without a link are skipped.
    ''' </summary>
    Private Function TryGetPropertySetNames(ByVal row As Row, ByVal model As Model, ByRef names As String) As Boolean
        Dim rowList3 As Query.RowCollection
        Dim materialstring2 As String
        rowList3 = Nothing
        If Not row.Helper.TryGetReferencedRows("", rowList3) Then
            Return Not String.IsNullOrEmpty(names)
        End If
        Dim proxy2 As Row
        For Each proxy2 In rowList3
            Dim proxy3 As Row = Nothing
            If Not proxy2.Helper.TryGetReferencedRow("", proxy3) Then
                Continue For
            End If
            materialstring2 = Nothing
            If proxy3.Helper.TryGetString("", materialstring2) Then
                If String.IsNullOrEmpty(names) Then
                    names = materialstring2
                Else
                    names = String.Format("{0} # {1}", names, materialstring2)
                End If
            End If
        Next
        Return Not String.IsNullOrEmpty(names)
    End Function

    ''' <summary>
    ''' Like TryGetPropertySetNames, but it reads each listed row's own string without a further
    ''' link.
    ''' </summary>
    Private Function TryGetReferencedNames(ByVal row As Row, ByVal model As Model, ByRef names As String) As Boolean
        Dim rowList3 As Query.RowCollection
        Dim proxy4 As Row
        rowList3 = Nothing
        If Not row.Helper.TryGetReferencedRows("", rowList3) Then
            Return Not String.IsNullOrEmpty(names)
        End If
        For Each proxy4 In rowList3
            Dim materialstring As String = Nothing
            If proxy4.Helper.TryGetString("", materialstring) Then
                If String.IsNullOrEmpty(names) Then
                    names = materialstring
                Else
                    names = String.Format("{0} # {1}", names, materialstring)
                End If
            End If
        Next
        Return Not String.IsNullOrEmpty(names)
    End Function

    ''' <summary>
    ''' name is left as it came in when the link or string lookup fails. The result reflects
    ''' whatever name holds afterwards.
    ''' </summary>
    Private Function TryGetReferencedName(ByVal row As Row, ByVal model As Model, ByRef name As String) As Boolean
        Dim proxy As Row
        proxy = Nothing
        If row.Helper.TryGetReferencedRow("", proxy) Then
            proxy.Helper.TryGetString("", name)
        End If
        Return Not String.IsNullOrEmpty(name)
    End Function

    ''' <summary>
    ''' Copies one string reached through sourceRow's link into a flat material column. It returns
    ''' silently if either lookup fails. A conflict is written to the console rather than reported
    ''' as a warning.
    ''' </summary>
    Private Sub AttachManufacturer(ByRef targetRow As Row, ByRef sourceRow As Row, ByVal isType As Boolean, ByRef model As Model)
        Dim missingColumns As DataModel.ColumnBase
        Dim nVLOOPSPAN As String
        Dim proxy As Row = Nothing
        missingColumns = Nothing
        If Not sourceRow.Helper.TryGetReferencedRow("", proxy) Then
            Return
        End If
        nVLOOPSPAN = Nothing
        If Not proxy.Helper.TryGetString("", nVLOOPSPAN) Then
            Return
        End If
        missingColumns = GetMaterialColumn(targetRow.Table, "Item_Physical_Macro_Material:Gegeven_Aanduiding", "Item_Physical_Macro_Material:Item_Business_Trade_Group_Product_Type:Classification_Reference_Type_Naam", isType, model)
        If Not targetRow.Cells.Contains(missingColumns.Key) Then
            targetRow.Cells.Add(missingColumns.Key, nVLOOPSPAN)
        Else
            Console.WriteLine("Cell exist: " & nVLOOPSPAN)
        End If
    End Sub


    ''' <summary>
    ''' Finds or creates a flat material column on table. The key comes only from name and isType,
    ''' so calls with the same name but a different identityName share one column. identityName is
    ''' used only when a column has to be created.
    ''' </summary>
    Private Function GetMaterialColumn(ByVal table As Table, ByVal identityName As String, ByVal name As String, ByVal isType As Boolean, ByVal model As Model) As ColumnBase
        Dim rowMaterialColumn As ColumnBase
        Dim materialIdentityKey As String
        Dim traceIdentity As IdentityBase
        rowMaterialColumn = Nothing
        If isType Then
            materialIdentityKey = Libraries.IFC2x3.Identities.GetFlatMaterialIdentityKeyForType(name)
        Else
            materialIdentityKey = Libraries.IFC2x3.Identities.GetFlatMaterialIdentityKey(name)
        End If
        ' An existing column is returned whatever its column type.
        If table.Columns.Contains(materialIdentityKey) Then
            rowMaterialColumn = table.Columns(materialIdentityKey)
            Return rowMaterialColumn
        End If
        If isType Then
            traceIdentity = Libraries.IFC2x3.Identities.GetFlatMaterialIdentityForType(table.Name, identityName, name, model)
        Else
            traceIdentity = Libraries.IFC2x3.Identities.GetFlatMaterialIdentity(table.Name, identityName, name, model)
        End If
        ' A length-typed column is created only when name is exactly "Width". Every other name
        ' yields a string column.
        If (name = "Width") Then
            rowMaterialColumn = table.Columns.Add(traceIdentity, Units.UnitType.Length, AggregationType.None)
        Else
            rowMaterialColumn = table.Columns.Add(traceIdentity, ColumnType.String)
        End If
        Return rowMaterialColumn
    End Function
End Class
