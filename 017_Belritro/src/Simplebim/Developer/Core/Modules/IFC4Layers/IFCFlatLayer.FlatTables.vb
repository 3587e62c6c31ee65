' Builds flat, string-valued columns that copy row-group membership onto rows, and adds boolean
' and string flat-attribute columns to the model's column, classification and property-set tables.
' CreateFlatWiseTables drives the instance path: it resolves a hidden identity per group
' classification and hands each pair to CreateFlatWiseTable, which reads _model and writes the
' group name, and optionally an aspect value, into every member row. FillClassificationTables is
' the shared path; it takes the target model as an argument and uses get-or-create helpers keyed
' by a flat attribute key derived from a name. Most of those helpers then pass the column to
' FlatAspect to tag it as mandatory.
Imports Belritro.My.Resources
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Layers
Imports Belritro.Simplebim.Developer.Core.Libraries
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Core.Progress

Namespace Simplebim.Developer.Core.Modules.IFC4Layers
Partial Public NotInheritable Class IFCFlatLayer
    Implements ILayerModule, IWithProgressReporting, IWithModuleConfiguration

#Region "Fields"

    ''' <summary>
    ''' Model whose cube, groups and tables the instance methods read and write, so it must be
    ''' assigned before CreateFlatWiseTables runs; the shared methods do not use it and take a model
    ''' argument instead.
    ''' </summary>
    Private _model As DataModel.Model

#End Region

    ''' <summary>
    ''' Returns True only when the flat identity looked up for the column and IFC version exists and
    ''' is a SemanticIdentity. In every other case it returns False and leaves identity as the
    ''' caller passed it.
    ''' </summary>
    Friend Function TryGetFlatIdentity(ByVal column As ColumnBase, ByVal ifcVersion As IfcVersion, ByRef identity As SemanticIdentity) As Boolean
        Dim tempIdentity As IdentityBase = IFC4.Identities.GetFlatIdentity(column, ifcVersion)
        If Not tempIdentity Is Nothing Then
            If TypeOf (tempIdentity) Is SemanticIdentity Then
                identity = tempIdentity
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Runs seven passes, one per group classification, each pairing a hidden identity (the column
    ''' to fill) with the classification whose groups supply the values. Only the first pass, over
    ''' element resources, also gets an attribute title identity, so only those rows receive a
    ''' second column holding the group's aspect value.
    ''' </summary>
    Private Sub CreateFlatWiseTables()
        Dim flatIdentity As SemanticIdentity
        Dim flatAttributeTitleIdentity As SemanticIdentity
        Dim elementClassification As ClassificationBase
        Dim flatClassification As ClassificationBase

        flatClassification = DC.Classifications.GetClassificationIdentity(Translations.flat, _model)

        flatIdentity = DC.Identities.GetIdentity(Translations.flatElement, _model)
        ' The hidden tag is set once on the identity here, before CreateFlatWiseTable adds a
        ' column for it to each table it reaches.
        flatIdentity.Metadata.SetItem(My.Resources.Hidden)

        flatAttributeTitleIdentity = DC.Identities.GetIdentity(Translations.flatAttributeTitle, _model)
        flatAttributeTitleIdentity.Metadata.SetItem(My.Resources.Hidden)

        elementClassification = _model.Cube.Classifications(Translations.elementResources)

        CreateFlatWiseTable(elementClassification, flatIdentity, flatAttributeTitleIdentity, flatClassification)

        flatIdentity = DC.Identities.GetIdentity(Translations.localPlacement, _model)
        flatIdentity.Metadata.SetItem(My.Resources.Hidden)

        ' Reset to Nothing so the title identity from the first pass is not reused; with Nothing,
        ' CreateFlatWiseTable skips the aspect column for this pass and each later one.
        flatAttributeTitleIdentity = Nothing

        elementClassification = _model.Cube.Classifications(Translations.relativePlacement)

        CreateFlatWiseTable(elementClassification, flatIdentity, flatAttributeTitleIdentity, flatClassification)

        flatIdentity = DC.Identities.GetIdentity(Translations.flatValue, _model)
        flatIdentity.Metadata.SetItem(My.Resources.Hidden)

        flatAttributeTitleIdentity = Nothing

        elementClassification = _model.Cube.Classifications.Item(Translations.elementValue)
        CreateFlatWiseTable(elementClassification, flatIdentity, flatAttributeTitleIdentity, flatClassification)

        flatIdentity = DC.Identities.GetIdentity(Translations.flatElementSpecificion, _model)
        flatIdentity.Metadata.SetItem(My.Resources.Hidden)

        flatAttributeTitleIdentity = Nothing

        elementClassification = _model.Cube.Classifications.Item(Translations.elementSpecification)

        CreateFlatWiseTable(elementClassification, flatIdentity, flatAttributeTitleIdentity, flatClassification)

        flatIdentity = DC.Identities.GetIdentity(Translations.flatElementType, _model)
        flatIdentity.Metadata.SetItem(My.Resources.Hidden)

        flatAttributeTitleIdentity = Nothing

        elementClassification = _model.Cube.Classifications.Item(Translations.elementType)

        CreateFlatWiseTable(elementClassification, flatIdentity, flatAttributeTitleIdentity, flatClassification)

        flatIdentity = DC.Identities.GetIdentity(Translations.flatRelSpaceBoundary, _model)
        flatIdentity.Metadata.SetItem(My.Resources.Hidden)

        flatAttributeTitleIdentity = Nothing

        elementClassification = _model.Cube.Classifications.Item(Translations.relSpaceBoundary)

        CreateFlatWiseTable(elementClassification, flatIdentity, flatAttributeTitleIdentity, flatClassification)

        flatIdentity = DC.Identities.GetIdentity(Translations.flatDateTitle, _model)
        flatIdentity.Metadata.SetItem(My.Resources.Hidden)

        flatAttributeTitleIdentity = Nothing

        elementClassification = _model.Cube.Classifications.Item(Translations.dateTitle)

        CreateFlatWiseTable(elementClassification, flatIdentity, flatAttributeTitleIdentity, flatClassification)

    End Sub

    ''' <summary>
    ''' For every row of every manual row group carrying the given classification, gets or adds a
    ''' string column for identity in that row's own table and writes the group's name into it. Rows
    ''' may live in different tables, so the column lookup is repeated for each row rather than done
    ''' once.
    ''' </summary>
    Private Sub CreateFlatWiseTable(ByVal classification As ClassificationBase, ByVal identity As IdentityBase, ByVal attributeIdentity As IdentityBase, ByVal flatClassification As ClassificationBase)
        Dim flat As ColumnBase = Nothing

        ' Resolved once for the whole call; it is the key used to read the aspect value from each
        ' group's properties.
        Dim aspectIdentity As IdentityBase = IFC4.Identities.GetFlatAttributeIdentity(Translations.flatAspect, _model.Cube)

        Dim value As RowGroupProperty = Nothing

        ' Example: a group named Level 1 with one row in each of two tables gives both tables a
        ' column for identity, and both rows get the cell value Level 1.
        For Each rowGroup As ManualRowGroup In _model.Groups.GetGroupsByClassification(classification)

            For Each element As Row In rowGroup.Rows

                If element.Table.TryGetColumn(identity, flat) = False Then
                    flat = element.Table.Columns.Add(identity, DataModel.Columns.ColumnType.String)
                End If

                ' Added on every row visited, including when the column already existed, so
                ' columns that were found rather than created are tagged as well.
                flat.Classifications.Add(flatClassification)

                element.Cells.Add(flat.Key, rowGroup.Name)

                If attributeIdentity IsNot Nothing Then

                    ' flat is reused for the attribute column; the next row's TryGetColumn call
                    ' sets it back to the identity column, so the reuse does not carry across
                    ' rows.
                    If element.Table.TryGetColumn(attributeIdentity, flat) = False Then
                        flat = element.Table.Columns.Add(attributeIdentity, DataModel.Columns.ColumnType.String)
                    End If

                    flat.Classifications.Add(flatClassification)

                    value = rowGroup.GroupProperties.Item(aspectIdentity)

                    ' The cell is written only when the group has the aspect property and it
                    ' resolves to a value; otherwise the row gets no cell here, although the
                    ' attribute column itself has already been created.
                    If value IsNot Nothing Then
                        If value.ResolvedValue IsNot Nothing Then
                            element.Cells.Add(flat.Key, value.ResolvedValue.ToString)
                        End If
                    End If
                End If

            Next

        Next

    End Sub

    ''' <summary>
    ''' Adds flat columns to the column, classification and property-set tables of the target model
    ''' and skips any of them the model lacks. The helpers build the key from the column name alone,
    ''' so the second approved and value calls on the classification table, and the second approved
    ''' call on the column table, find the column made by the first call instead of adding another.
    ''' </summary>
    Private Shared Sub FillClassificationTables(ByVal flatClassification As ClassificationBase, ByVal targetModel As DataModel.Model)
        Dim columnTable As Table = targetModel.Tables.Item(My.Resources.Column)
        Dim classificationTable As Table = targetModel.Tables.Item(My.Resources.Classification)
        Dim propertyTable As Table = targetModel.Tables.Item(My.Resources.PropertySet)

        If Not classificationTable Is Nothing Then

            CreateFlatBooleanColumn(classificationTable, My.Resources.ClassificationHeader, My.Resources.approved, flatClassification)

            CreateFlatBooleanColumn(classificationTable, My.Resources.ClassificationHeader, My.Resources.ifcEntity, flatClassification)

            FitStringColumn(classificationTable, My.Resources.ClassificationHeader, My.Resources.ifcName, flatClassification)

            FitStringColumn(classificationTable, My.Resources.ClassificationHeader, My.Resources.value, flatClassification)

            CreateFlatBooleanColumn(classificationTable, My.Resources.ClassificationReference, My.Resources.approved, flatClassification)

            GetFlatField(classificationTable, My.Resources.ClassificationReference, My.Resources.description, flatClassification)

            FitStringColumn(classificationTable, My.Resources.ClassificationReference, My.Resources.value, flatClassification)

        End If

        If Not columnTable Is Nothing Then
            CreateFlatBooleanColumn(columnTable, My.Resources.ColumnHeader, My.Resources.approved, flatClassification)

            CreateFlatBooleanColumn(columnTable, My.Resources.ColumnHeader, My.Resources.ifcEntity, flatClassification)

            FitStringColumn(columnTable, My.Resources.ColumnHeader, My.Resources.ifcName, flatClassification)

            FitStringColumn(columnTable, My.Resources.ColumnHeader, My.Resources.value, flatClassification)

            CreateFlatBooleanColumn(columnTable, My.Resources.ColumnDetails, My.Resources.approved, flatClassification)

            FitStringColumn(columnTable, My.Resources.ColumnDetails, My.Resources.sorting, flatClassification)

        End If

        If Not propertyTable Is Nothing Then
            CreateFlatBooleanColumn(propertyTable, My.Resources.PropertyHeader, My.Resources.modified, flatClassification)
        End If
    End Sub

    ''' <summary>
    ''' Get-or-create for a string column keyed by the entity name. Unlike FitStringColumn, it does
    ''' not pass the column to FlatAspect, so a column it creates carries only the given
    ''' classification.
    ''' </summary>
    Private Shared Function GetFlatField(ByVal targetTable As Table, ByVal field As String, ByVal entity As String, ByVal classification As ClassificationBase) As ColumnBase
        Dim flatColumn As StringColumn
        Dim flatColumnKey As String

        flatColumnKey = IFC4.Identities.GetFlatAttributeIdentityKeyForType(entity)

        If (targetTable.Columns.Contains(flatColumnKey)) Then
            flatColumn = targetTable.Columns.Item(flatColumnKey)
        Else
            flatColumn = CreateFlatStringColumn(targetTable, entity, classification, targetTable.Model)
        End If

        Return flatColumn
    End Function

    ''' <summary>
    ''' Gets or creates a boolean column keyed by columnName; headerTableName plays no part in the
    ''' key. FlatAspect runs on both branches, so an existing column is tagged mandatory as well.
    ''' </summary>
    Private Shared Function CreateFlatBooleanColumn(ByVal targetTable As Table, ByVal headerTableName As String, ByVal columnName As String, ByVal classification As ClassificationBase) As ColumnBase
        Dim flatColumn As BooleanColumn
        Dim flatColumnKey As String

        flatColumnKey = IFC4.Identities.GetFlatAttributeIdentityKeyForType(columnName)

        If (targetTable.Columns.Contains(flatColumnKey)) Then
            flatColumn = targetTable.Columns.Item(flatColumnKey)
        Else
            flatColumn = CreateBooleanColumn(targetTable, targetTable.Name, headerTableName, columnName, classification, targetTable.Model)
        End If

        FlatAspect(flatColumn)

        Return flatColumn
    End Function

    ''' <summary>
    ''' Same get-or-create as CreateFlatBooleanColumn but for string columns; here columnName holds
    ''' the header name and entity is the name the key is built from.
    ''' </summary>
    Private Shared Function FitStringColumn(ByVal targetTable As Table, ByVal columnName As String, ByVal entity As String, ByVal classification As ClassificationBase) As ColumnBase
        Dim flatColumn As StringColumn
        Dim flatColumnKey As String

        flatColumnKey = IFC4.Identities.GetFlatAttributeIdentityKeyForType(entity)

        If (targetTable.Columns.Contains(flatColumnKey)) Then
            flatColumn = targetTable.Columns.Item(flatColumnKey)
        Else
            flatColumn = CreateFlatStringColumn(targetTable, entity, classification, targetTable.Model)
        End If

        FlatAspect(flatColumn)

        Return flatColumn
    End Function

    ''' <summary>
    ''' Adds a string column under the flat attribute identity for columnName in the target model's
    ''' cube and tags it with the classification by key. It does not look for an existing column, so
    ''' callers check Contains first.
    ''' </summary>
    Private Shared Function CreateFlatStringColumn(ByVal targetTable As Table, ByVal columnName As String, ByVal classification As ClassificationBase, ByVal targetModel As DataModel.Model) As DataModel.Columns.StringColumn
        Dim identity As SemanticIdentity = IFC4.Identities.GetFlatAttributeIdentityForType(columnName, targetModel.Cube)

        Dim column As StringColumn = targetTable.Columns.Add(identity, DataModel.Columns.ColumnType.String)

        column.Classifications.Add(classification.Key)

        Return column
    End Function

    ''' <summary>
    ''' Boolean counterpart of CreateFlatStringColumn. Only columnName, the classification and the
    ''' model's cube shape the column, while tableName and fieldName take no part.
    ''' </summary>
    Private Shared Function CreateBooleanColumn(ByVal targetTable As Table, ByVal tableName As String, ByVal fieldName As String, ByVal columnName As String, ByVal classification As ClassificationBase, ByVal targetModel As DataModel.Model) As DataModel.Columns.BooleanColumn
        Dim identity As SemanticIdentity = IFC4.Identities.GetFlatAttributeIdentityForType(columnName, targetModel.Cube)

        Dim column As BooleanColumn = targetTable.Columns.Add(identity, DataModel.Columns.ColumnType.Boolean)

        column.Classifications.Add(classification.Key)

        Return column
    End Function

    ''' <summary>
    ''' Takes the mandatory classification from the column's own cube, so a column gets the
    ''' classification of the model it belongs to; a Nothing column is ignored.
    ''' </summary>
    Private Shared Sub FlatAspect(ByVal column As ColumnBase)
        If Not column Is Nothing Then
            Dim columnClassifications As ColumnClassificationCollection = column.Classifications
            Dim columnCube As Cube = column.Cube
            columnClassifications.Add(DC.Classifications.GetExpressMandatoryClassification(columnCube))
        End If
    End Sub

End Class
End Namespace
