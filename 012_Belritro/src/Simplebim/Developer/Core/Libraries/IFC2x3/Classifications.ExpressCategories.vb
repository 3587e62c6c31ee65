' Builds group categories on a data model for classifications and exposes two lookups of shared
' classifications. Each private helper first registers the classification through
' model.GroupCategories.Add and then attaches columns or a table filter to the category that call
' returns, so the category must exist before any column is added. The property and relation
' helpers register a category on every call. The table helper registers one only when the named
' table exists. The two public functions hand the model's Cube to DC.Classifications and return
' its result unchanged.
Imports Belritro.Simplebim.Developer.Core.Libraries.DC

Namespace Simplebim.Developer.Core.Libraries.IFC2x3
Partial Public Class Classifications
    ''' <summary>
    ''' Registers a group category for the classification in the model with key, label and class
    ''' columns, then adds extra columns or a table filter chosen by classification.SourceKey.
    ''' </summary>
    Private Shared Sub AddPropertyCategory(ByVal classification As DataCube.Identification.ClassificationBase, ByVal model As DataCube.DataModel.Model, ByVal oFirst As DataCube.Identification.IdentityBase, ByVal oSecond As DataCube.Identification.IdentityBase, ByVal oClass As DataCube.Identification.IdentityBase)
        Dim category As DataCube.DataModel.RowGroupCategory
        Dim relToCol As DataCube.Identification.SemanticIdentity
        ' Starts as Nothing because TryGetTable fills it by reference, and it is read only when
        ' that call returns True.
        Dim relToTable As DataCube.DataModel.Table = Nothing
        ' Registration and the three base columns come before the Select Case, so a category with
        ' just these columns exists even when SourceKey matches no branch.
        category = model.GroupCategories.Add(classification)
        ' The first and class identities are Reference columns and the second is a String column,
        ' all with Unique aggregation, matching the relation helper's first three columns.
        category.Properties.Add(oFirst, DataCube.DataModel.Columns.ColumnType.Reference, DataCube.AggregationType.Unique)
        category.Properties.Add(oSecond, DataCube.DataModel.Columns.ColumnType.String, DataCube.AggregationType.Unique)
        category.Properties.Add(oClass, DataCube.DataModel.Columns.ColumnType.Reference, DataCube.AggregationType.Unique)
        Select Case classification.SourceKey
            ' Adds nine owner-history columns through the one reused relToCol variable; only the
            ' first, IfcOwnerHistory_IfcActor, is a Reference column and the other eight are
            ' String.
            Case "IfcOwnerHistory"
                relToCol = Identities.GetFlatAttributeIdentity("IfcOwnerHistory_IfcActor", model)
                category.Properties.Add(relToCol, DataCube.DataModel.Columns.ColumnType.Reference, DataCube.AggregationType.Unique)
                relToCol = Identities.GetFlatAttributeIdentity("IfcOwnerHistory_IfcAction", model)
                category.Properties.Add(relToCol, DataCube.DataModel.Columns.ColumnType.String, DataCube.AggregationType.Unique)
                relToCol = Identities.GetFlatAttributeIdentity("IfcOwnerHistory_IfcApplication", model)
                category.Properties.Add(relToCol, DataCube.DataModel.Columns.ColumnType.String, DataCube.AggregationType.Unique)
                relToCol = Identities.GetFlatAttributeIdentity("IfcOwnerHistory_IfcPersonAndOrganization", model)
                category.Properties.Add(relToCol, DataCube.DataModel.Columns.ColumnType.String, DataCube.AggregationType.Unique)
                relToCol = Identities.GetFlatAttributeIdentity("IfcOwnerHistory_IfcCalendarDate_CreationDate", model)
                category.Properties.Add(relToCol, DataCube.DataModel.Columns.ColumnType.String, DataCube.AggregationType.Unique)
                relToCol = Identities.GetFlatAttributeIdentity("IfcOwnerHistory_IfcCalendarDate_LastModifiedDate", model)
                category.Properties.Add(relToCol, DataCube.DataModel.Columns.ColumnType.String, DataCube.AggregationType.Unique)
                relToCol = Identities.GetFlatAttributeIdentity("IfcOwnerHistory_IfcActor_LastModifyingActor", model)
                category.Properties.Add(relToCol, DataCube.DataModel.Columns.ColumnType.String, DataCube.AggregationType.Unique)
                relToCol = Identities.GetFlatAttributeIdentity("IfcOwnerHistory_IfcPersonAndOrganization_LastModifyingUser", model)
                category.Properties.Add(relToCol, DataCube.DataModel.Columns.ColumnType.String, DataCube.AggregationType.Unique)
                relToCol = Identities.GetFlatAttributeIdentity("IfcOwnerHistory_IfcApplication_LastModifyingApplication", model)
                category.Properties.Add(relToCol, DataCube.DataModel.Columns.ColumnType.String, DataCube.AggregationType.Unique)

            ' Adds five String columns, the last two being the same owner-history application and
            ' action identities that the IfcOwnerHistory branch also adds.
            Case "IfcObject"
                relToCol = Identities.GetFlatAttributeIdentity("IfcObject.IfcObjectTypeOf_R", model)
                category.Properties.Add(relToCol, DataCube.DataModel.Columns.ColumnType.String, DataCube.AggregationType.Unique)
                relToCol = Identities.GetFlatAttributeIdentity("IfcRelDefinesByObject", model)
                category.Properties.Add(relToCol, DataCube.DataModel.Columns.ColumnType.String, DataCube.AggregationType.Unique)
                relToCol = Identities.GetFlatAttributeIdentity("IfcRelDefinesByType", model)
                category.Properties.Add(relToCol, DataCube.DataModel.Columns.ColumnType.String, DataCube.AggregationType.Unique)
                relToCol = Identities.GetFlatAttributeIdentity("IfcOwnerHistory_IfcApplication", model)
                category.Properties.Add(relToCol, DataCube.DataModel.Columns.ColumnType.String, DataCube.AggregationType.Unique)
                relToCol = Identities.GetFlatAttributeIdentity("IfcOwnerHistory_IfcAction", model)
                category.Properties.Add(relToCol, DataCube.DataModel.Columns.ColumnType.String, DataCube.AggregationType.Unique)

            ' Both keys share one branch that adds a single String column with UniqueDistinct
            ' rather than Unique aggregation.
            Case "UnreadableKey1", "UnreadableKey2"
                relToCol = Identities.GetFlatAttributeIdentity("UnreadableAttribute1", model)
                category.Properties.Add(relToCol, DataCube.DataModel.Columns.ColumnType.String, DataCube.AggregationType.UniqueDistinct)

            Case "UnreadableKey3"
                ' When the table is not in the model, no filter is added and the category keeps
                ' only its three base columns, with no error raised.
                If model.Tables.TryGetTable("UnreadableTable1", relToTable) Then
                    category.AddTableFilter(relToTable)
                End If

            Case Else
                ' Leaving here has the same effect as falling out of the Select, so any other key
                ' yields a category with only the base columns.
                Exit Sub
        End Select
    End Sub

    ''' <summary>
    ''' Registers a category with the same three base columns plus subject and object Reference
    ''' columns, then an owner-history String column; there is no branch on SourceKey, so every call
    ''' adds all six columns.
    ''' </summary>
    Private Shared Sub AddRelationCategory(ByVal classification As DataCube.Identification.ClassificationBase, ByVal model As DataCube.DataModel.Model, ByVal oFirst As DataCube.Identification.IdentityBase, ByVal oSecond As DataCube.Identification.IdentityBase, ByVal oClass As DataCube.Identification.IdentityBase, ByVal oSubject As DataCube.Identification.IdentityBase, ByVal oObject As DataCube.Identification.IdentityBase)
        Dim category As DataCube.DataModel.RowGroupCategory
        category = model.GroupCategories.Add(classification)
        category.Properties.Add(oFirst, DataCube.DataModel.Columns.ColumnType.Reference, DataCube.AggregationType.Unique)
        category.Properties.Add(oSecond, DataCube.DataModel.Columns.ColumnType.String, DataCube.AggregationType.Unique)
        category.Properties.Add(oClass, DataCube.DataModel.Columns.ColumnType.Reference, DataCube.AggregationType.Unique)
        category.Properties.Add(oSubject, DataCube.DataModel.Columns.ColumnType.Reference, DataCube.AggregationType.Unique)
        category.Properties.Add(oObject, DataCube.DataModel.Columns.ColumnType.Reference, DataCube.AggregationType.Unique)
        ' The owner-history identity is resolved against this model by its attribute key after the
        ' five identities passed in have been added.
        Dim relToCol As DataCube.Identification.IdentityBase = Identities.GetFlatAttributeIdentity("IfcRoot_IfcOwnerHistory", model)
        category.Properties.Add(relToCol, DataCube.DataModel.Columns.ColumnType.String, DataCube.AggregationType.UniqueDistinct)
    End Sub

    ''' <summary>
    ''' Unlike the other helpers, this registers no category at all when the table tableKey names is not in the
    ''' model.
    ''' </summary>
    Private Shared Sub AddTableCategory(ByVal classification As DataCube.Identification.ClassificationBase, ByVal model As DataCube.DataModel.Model, ByVal tableKey As String)
        ' Starts as Nothing because TryGetTable fills it by reference before the filter uses it.
        Dim table0 As DataCube.DataModel.Table = Nothing
        If model.Tables.TryGetTable(tableKey, table0) Then
            ' The category is created inside the If, so a missing table leaves
            ' model.GroupCategories untouched.
            Dim category As DataCube.DataModel.RowGroupCategory = model.GroupCategories.Add(classification)
            category.AddTableFilter(table0)
            ' Set after the filter is attached, on the category this call just registered.
            category.ContainsUniqueRows = True
        End If
    End Sub

    ''' <summary>
    ''' The model is passed ByRef but never reassigned, so the caller's variable is unchanged; only
    ''' its Cube reaches DC.Classifications, and a Nothing model fails on the Cube access.
    ''' </summary>
    Public Shared Function GetExpressInverseClassification(ByRef model As DataCube.DataModel.Model) As DataCube.Identification.NamedClassification
        Return DC.Classifications.GetExpressInverseClassification(model.Cube)
    End Function

    ''' <summary>
    ''' Forwards to the IFC2x3-specific mandatory classification of the model's Cube, with the same
    ''' ByRef and Cube handling as the inverse lookup.
    ''' </summary>
    Public Shared Function GetExpressMandatoryClassification(ByRef model As DataCube.DataModel.Model) As DataCube.Identification.NamedClassification
        Return DC.Classifications.GetIfc2x3MandatoryClassification(model.Cube)
    End Function

End Class
End Namespace
