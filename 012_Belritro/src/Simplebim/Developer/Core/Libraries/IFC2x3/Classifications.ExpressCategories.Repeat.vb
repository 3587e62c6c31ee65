' Builds row-group categories on a model from classifications. Each helper adds a category for the
' given classification to model.GroupCategories and then gives it property definitions or a table
' filter. AddGroupColumnsByKey adds three fixed properties and then extra flat-attribute
' properties chosen by the classification's source key. AddGroupWithExtraColumns adds five fixed
' properties plus one concatenated-list attribute, and AddUniqueRowGroupForTable creates a
' category only when the named table exists. The two public functions pass the model's cube to the
' DC library to fetch named classifications, and nothing is shared between calls except the model
' they change.
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace simplebim.Developer.Core.Libraries.IFC2x3
Partial Public Class Classifications
    ''' <summary>
    ''' Creates the category first, then adds properties in call order: identity1 as String,
    ''' identity2 as Double, identity3 as String, all aggregated as Common, followed by whatever the
    ''' source-key branch below adds.
    ''' </summary>
    Private Shared Sub AddGroupColumnsByKey(classification As ClassificationBase, model As Model, identity1 As IdentityBase, identity2 As IdentityBase, identity3 As IdentityBase)
        Dim category As RowGroupCategory
        Dim propertyDefinition As RowGroupPropertyDefinition
        Dim identity As SemanticIdentity
        ' Starts as Nothing so it holds a defined value before TryGetTable fills it in the last
        ' branch.
        Dim table As Table = Nothing

        ' RowGroup Category + Properties
        category = model.GroupCategories.Add(classification)
        propertyDefinition = category.Properties.Add(identity1, ColumnType.String, AggregationType.Common)
        propertyDefinition = category.Properties.Add(identity2, ColumnType.Double, AggregationType.Common)
        propertyDefinition = category.Properties.Add(identity3, ColumnType.String, AggregationType.Common)

        ' More properties

        Select Case classification.SourceKey
            ' Nine flat attributes are added here: the first as String and the other eight as
            ' Double, all aggregated as Common.
            Case Resources2.StringLookup.GetString(447876)
                identity = Identities.GetFlatAttributeIdentity(Resources2.StringLookup.GetString(447918), model)
                propertyDefinition = category.Properties.Add(identity, ColumnType.String, AggregationType.Common)
                identity = Identities.GetFlatAttributeIdentity(Resources2.StringLookup.GetString(447936), model)
                propertyDefinition = category.Properties.Add(identity, ColumnType.Double, AggregationType.Common)
                identity = Identities.GetFlatAttributeIdentity(Resources2.StringLookup.GetString(447966), model)
                propertyDefinition = category.Properties.Add(identity, ColumnType.Double, AggregationType.Common)
                identity = Identities.GetFlatAttributeIdentity(Resources2.StringLookup.GetString(447994), model)
                propertyDefinition = category.Properties.Add(identity, ColumnType.Double, AggregationType.Common)
                identity = Identities.GetFlatAttributeIdentity(Resources2.StringLookup.GetString(448038), model)
                propertyDefinition = category.Properties.Add(identity, ColumnType.Double, AggregationType.Common)
                identity = Identities.GetFlatAttributeIdentity(Resources2.StringLookup.GetString(448052), model)
                propertyDefinition = category.Properties.Add(identity, ColumnType.Double, AggregationType.Common)
                identity = Identities.GetFlatAttributeIdentity(Resources2.StringLookup.GetString(448064), model)
                propertyDefinition = category.Properties.Add(identity, ColumnType.Double, AggregationType.Common)
                identity = Identities.GetFlatAttributeIdentity(Resources2.StringLookup.GetString(448102), model)
                propertyDefinition = category.Properties.Add(identity, ColumnType.Double, AggregationType.Common)
                identity = Identities.GetFlatAttributeIdentity(Resources2.StringLookup.GetString(448140), model)
                propertyDefinition = category.Properties.Add(identity, ColumnType.Double, AggregationType.Common)

            ' Five flat attributes are added here, all as Double with Common aggregation.
            Case Resources2.StringLookup.GetString(448176)
                identity = Identities.GetFlatAttributeIdentity(Resources2.StringLookup.GetString(448226), model)
                propertyDefinition = category.Properties.Add(identity, ColumnType.Double, AggregationType.Common)
                identity = Identities.GetFlatAttributeIdentity(Resources2.StringLookup.GetString(448254), model)
                propertyDefinition = category.Properties.Add(identity, ColumnType.Double, AggregationType.Common)
                identity = Identities.GetFlatAttributeIdentity(Resources2.StringLookup.GetString(448294), model)
                propertyDefinition = category.Properties.Add(identity, ColumnType.Double, AggregationType.Common)
                identity = Identities.GetFlatAttributeIdentity(Resources2.StringLookup.GetString(448326), model)
                propertyDefinition = category.Properties.Add(identity, ColumnType.Double, AggregationType.Common)
                identity = Identities.GetFlatAttributeIdentity(Resources2.StringLookup.GetString(448354), model)
                propertyDefinition = category.Properties.Add(identity, ColumnType.Double, AggregationType.Common)

            ' Two source keys share this branch, and both get the same single Double attribute. It
            ' is aggregated as ConcatenatedList rather than Common, so differing row values are
            ' joined instead of collapsed.
            Case Resources2.StringLookup.GetString(448384), Resources2.StringLookup.GetString(448428)
                identity = Identities.GetFlatAttributeIdentity(Resources2.StringLookup.GetString(448494), model)
                propertyDefinition = category.Properties.Add(identity, ColumnType.Double, AggregationType.ConcatenatedList)

            ' The category is still created even when the table lookup fails. In that case it has
            ' no filter and only the three fixed properties.
            Case Resources2.StringLookup.GetString(448532)
                If model.Tables.TryGetTable(Resources2.StringLookup.GetString(448572), table) Then
                    category.AddTableFilter(table)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Adds identity1 as String, identity2 as Double and identities 3 to 5 as String, all with
    ''' Common aggregation. It does not branch on the source key, so every classification gets the
    ''' same six properties.
    ''' </summary>
    Private Shared Sub AddGroupWithExtraColumns(classification As ClassificationBase, model As Model, identity1 As IdentityBase, identity2 As IdentityBase, identity3 As IdentityBase, identity4 As IdentityBase, identity5 As IdentityBase)
        Dim category As RowGroupCategory

        ' RowGroup Category + Properties
        category = model.GroupCategories.Add(classification)
        Dim propertyDefinition As RowGroupPropertyDefinition = category.Properties.Add(identity1, ColumnType.String, AggregationType.Common)
        propertyDefinition = category.Properties.Add(identity2, ColumnType.Double, AggregationType.Common)
        propertyDefinition = category.Properties.Add(identity3, ColumnType.String, AggregationType.Common)
        propertyDefinition = category.Properties.Add(identity4, ColumnType.String, AggregationType.Common)
        propertyDefinition = category.Properties.Add(identity5, ColumnType.String, AggregationType.Common)

        ' The attribute identity is resolved against this model, so the same looked-up name yields
        ' the identity for the model being built.
        Dim Key As IdentityBase = Identities.GetFlatAttributeIdentity(Resources2.StringLookup.GetString(448606), model)
        propertyDefinition = category.Properties.Add(Key, ColumnType.Double, AggregationType.ConcatenatedList)
    End Sub

    ''' <summary>
    ''' A missing table means no category is added at all, unlike AddGroupColumnsByKey, which adds
    ''' the category before looking up its table.
    ''' </summary>
    Private Shared Sub AddUniqueRowGroupForTable(classification As ClassificationBase, model As Model, tableKey As String)
        Dim category As RowGroupCategory
        Dim table As Table = Nothing

        If model.Tables.TryGetTable(tableKey, table) Then
            ' RowGroup Category + Properties
            category = model.GroupCategories.Add(classification)
            category.AddTableFilter(table)
            ' Marks the category as holding unique rows, after the table filter has limited it to
            ' the rows of that one table.
            category.ContainsUniqueRows = True
        End If
    End Sub

    ''' <summary>
    ''' Reads only model.Cube and returns what the DC library builds from that cube.
    ''' </summary>
    Public Shared Function GetExpressInverseClassification(ByRef model As Model) As NamedClassification
        Dim cube As Cube = model.Cube
        Return Global.Belritro.simplebim.Developer.Core.Libraries.DC.Classifications.GetExpressInverseClassification(cube)
    End Function

    ''' <summary>
    ''' Despite the Express name, this forwards to the DC library's Ifc2x3 mandatory-classification
    ''' function, using the model's cube.
    ''' </summary>
    Public Shared Function GetExpressMandatoryClassification(ByRef model As Model) As NamedClassification
        Dim cube As Cube = model.Cube
        Return Global.Belritro.simplebim.Developer.Core.Libraries.DC.Classifications.GetIfc2x3MandatoryClassification(cube)
    End Function

End Class
End Namespace
