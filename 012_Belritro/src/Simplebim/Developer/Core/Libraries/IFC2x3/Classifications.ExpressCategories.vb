Imports Belritro.Simplebim.Developer.Core.Libraries.DC

Namespace Simplebim.Developer.Core.Libraries.IFC2x3
Partial Public Class Classifications
    ''' <summary>
    ''' Registers a group category for classification c in model s with key, label and class
    ''' columns, then adds extra columns or a table filter chosen by c.SourceKey.
    ''' </summary>
    Private Shared Sub AddPropertyCategory(ByVal c As DataCube.Identification.ClassificationBase, ByVal s As DataCube.DataModel.Model, ByVal oFirst As DataCube.Identification.IdentityBase, ByVal oSecond As DataCube.Identification.IdentityBase, ByVal oClass As DataCube.Identification.IdentityBase)
        Dim gc As DataCube.DataModel.RowGroupCategory
        Dim relToCol As DataCube.Identification.SemanticIdentity
        Dim relToTable As DataCube.DataModel.Table = Nothing
        ' The category is added before the source key is checked, so an unmatched key still leaves
        ' a category with the three base columns.
        gc = s.GroupCategories.Add(c)
        gc.Properties.Add(oFirst, DataCube.DataModel.Columns.ColumnType.Reference, DataCube.AggregationType.Unique)
        gc.Properties.Add(oSecond, DataCube.DataModel.Columns.ColumnType.String, DataCube.AggregationType.Unique)
        gc.Properties.Add(oClass, DataCube.DataModel.Columns.ColumnType.Reference, DataCube.AggregationType.Unique)
        Select Case c.SourceKey
            Case "IfcOwnerHistory"
                ' The actor is the only owner-history column added as an entity; the other
                ' owner-history columns are labels.
                relToCol = Identities.GetFlatAttributeIdentity("IfcOwnerHistory_IfcActor", s)
                gc.Properties.Add(relToCol, DataCube.DataModel.Columns.ColumnType.Reference, DataCube.AggregationType.Unique)
                relToCol = Identities.GetFlatAttributeIdentity("IfcOwnerHistory_IfcAction", s)
                gc.Properties.Add(relToCol, DataCube.DataModel.Columns.ColumnType.String, DataCube.AggregationType.Unique)
                relToCol = Identities.GetFlatAttributeIdentity("IfcOwnerHistory_IfcApplication", s)
                gc.Properties.Add(relToCol, DataCube.DataModel.Columns.ColumnType.String, DataCube.AggregationType.Unique)
                relToCol = Identities.GetFlatAttributeIdentity("IfcOwnerHistory_IfcPersonAndOrganization", s)
                gc.Properties.Add(relToCol, DataCube.DataModel.Columns.ColumnType.String, DataCube.AggregationType.Unique)
                relToCol = Identities.GetFlatAttributeIdentity("IfcOwnerHistory_IfcCalendarDate_CreationDate", s)
                gc.Properties.Add(relToCol, DataCube.DataModel.Columns.ColumnType.String, DataCube.AggregationType.Unique)
                relToCol = Identities.GetFlatAttributeIdentity("IfcOwnerHistory_IfcCalendarDate_LastModifiedDate", s)
                gc.Properties.Add(relToCol, DataCube.DataModel.Columns.ColumnType.String, DataCube.AggregationType.Unique)
                relToCol = Identities.GetFlatAttributeIdentity("IfcOwnerHistory_IfcActor_LastModifyingActor", s)
                gc.Properties.Add(relToCol, DataCube.DataModel.Columns.ColumnType.String, DataCube.AggregationType.Unique)
                relToCol = Identities.GetFlatAttributeIdentity("IfcOwnerHistory_IfcPersonAndOrganization_LastModifyingUser", s)
                gc.Properties.Add(relToCol, DataCube.DataModel.Columns.ColumnType.String, DataCube.AggregationType.Unique)
                relToCol = Identities.GetFlatAttributeIdentity("IfcOwnerHistory_IfcApplication_LastModifyingApplication", s)
                gc.Properties.Add(relToCol, DataCube.DataModel.Columns.ColumnType.String, DataCube.AggregationType.Unique)

            Case "IfcObject"
                relToCol = Identities.GetFlatAttributeIdentity("IfcObject.IfcObjectTypeOf_R", s)
                gc.Properties.Add(relToCol, DataCube.DataModel.Columns.ColumnType.String, DataCube.AggregationType.Unique)
                relToCol = Identities.GetFlatAttributeIdentity("IfcRelDefinesByObject", s)
                gc.Properties.Add(relToCol, DataCube.DataModel.Columns.ColumnType.String, DataCube.AggregationType.Unique)
                relToCol = Identities.GetFlatAttributeIdentity("IfcRelDefinesByType", s)
                gc.Properties.Add(relToCol, DataCube.DataModel.Columns.ColumnType.String, DataCube.AggregationType.Unique)
                ' These reuse the same owner-history identities as the IfcOwnerHistory case, so
                ' both categories show matching application and action columns.
                relToCol = Identities.GetFlatAttributeIdentity("IfcOwnerHistory_IfcApplication", s)
                gc.Properties.Add(relToCol, DataCube.DataModel.Columns.ColumnType.String, DataCube.AggregationType.Unique)
                relToCol = Identities.GetFlatAttributeIdentity("IfcOwnerHistory_IfcAction", s)
                gc.Properties.Add(relToCol, DataCube.DataModel.Columns.ColumnType.String, DataCube.AggregationType.Unique)

            Case "UnreadableKey1", "UnreadableKey2"
                relToCol = Identities.GetFlatAttributeIdentity("UnreadableAttribute1", s)
                ' This column and the owner-history column in AddRelationCategory use
                ' UniqueDistinct; every other added column uses Unique.
                gc.Properties.Add(relToCol, DataCube.DataModel.Columns.ColumnType.String, DataCube.AggregationType.UniqueDistinct)

            Case "UnreadableKey3"
                ' When the table is missing, no filter is added but the category stays registered.
                If s.Tables.TryGetTable("UnreadableTable1", relToTable) Then
                    gc.AddTableFilter(relToTable)
                End If

            Case Else
                Exit Sub
        End Select
    End Sub

    ''' <summary>
    ''' Like AddPropertyCategory, but also adds subject and object entity columns and always adds
    ''' the root owner-history column.
    ''' </summary>
    Private Shared Sub AddRelationCategory(ByVal c As DataCube.Identification.ClassificationBase, ByVal s As DataCube.DataModel.Model, ByVal oFirst As DataCube.Identification.IdentityBase, ByVal oSecond As DataCube.Identification.IdentityBase, ByVal oClass As DataCube.Identification.IdentityBase, ByVal oSubject As DataCube.Identification.IdentityBase, ByVal oObject As DataCube.Identification.IdentityBase)
        Dim gc As DataCube.DataModel.RowGroupCategory
        gc = s.GroupCategories.Add(c)
        gc.Properties.Add(oFirst, DataCube.DataModel.Columns.ColumnType.Reference, DataCube.AggregationType.Unique)
        gc.Properties.Add(oSecond, DataCube.DataModel.Columns.ColumnType.String, DataCube.AggregationType.Unique)
        gc.Properties.Add(oClass, DataCube.DataModel.Columns.ColumnType.Reference, DataCube.AggregationType.Unique)
        gc.Properties.Add(oSubject, DataCube.DataModel.Columns.ColumnType.Reference, DataCube.AggregationType.Unique)
        gc.Properties.Add(oObject, DataCube.DataModel.Columns.ColumnType.Reference, DataCube.AggregationType.Unique)
        Dim relToCol As DataCube.Identification.IdentityBase = Identities.GetFlatAttributeIdentity("IfcRoot_IfcOwnerHistory", s)
        gc.Properties.Add(relToCol, DataCube.DataModel.Columns.ColumnType.String, DataCube.AggregationType.UniqueDistinct)
    End Sub

    ''' <summary>
    ''' Unlike the other helpers, this registers no category at all when table sG is not in the
    ''' model.
    ''' </summary>
    Private Shared Sub AddTableCategory(ByVal c As DataCube.Identification.ClassificationBase, ByVal s As DataCube.DataModel.Model, ByVal sG As String)
        Dim table0 As DataCube.DataModel.Table = Nothing
        If s.Tables.TryGetTable(sG, table0) Then
            Dim gc0 As DataCube.DataModel.RowGroupCategory = s.GroupCategories.Add(c)
            gc0.AddTableFilter(table0)
            ' Set only after the filter is attached, and only on this table-backed category.
            gc0.ContainsUniqueRows = True
        End If
    End Sub

    ''' <summary>
    ''' Reads the model's cube and delegates; the model reference is not reassigned.
    ''' </summary>
    Public Shared Function GetExpressInverseClassification(ByRef model As DataCube.DataModel.Model) As DataCube.Identification.NamedClassification
        Dim cube As DataCube.Cube = model.Cube
        Return DC.Classifications.GetExpressInverseClassification(cube)
    End Function

    Public Shared Function GetExpressMandatoryClassification(ByRef model As DataCube.DataModel.Model) As DataCube.Identification.NamedClassification
        Dim cube As DataCube.Cube = model.Cube
        ' Uses the IFC 2x3-specific mandatory classification, while the inverse one above comes
        ' from the general helper.
        Return DC.Classifications.GetIfc2x3MandatoryClassification(cube)
    End Function

End Class
End Namespace
