' Helpers of the Ifc2x3Merge class that attach attribute columns to data-model tables and fill
' string lookup dictionaries. AddAttributeIdentity tags a column that already exists, while
' AddAttribute creates a new column on an entity's table. AddAttribute picks the new column's
' source identity, hierarchy and propagation identity from its deleted and renamed flags. The
' three AddDeletedTo subs each add fixed key/value pairs to a dictionary the caller supplies.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Libraries.DC

Namespace Simplebim.Developer.Core.Libraries.IFC4
Partial Public Class Ifc2x3Merge

#Region "Private methods"

    ''' <summary>
    ''' The table and column must already exist, because they are looked up by key and name rather
    ''' than created. The attribute identity is built against the column's own Model, not the model
    ''' argument.
    ''' </summary>
    Private Shared Sub AddAttributeIdentity(ByVal tableKey As String, ByVal columnName As String, ByVal attributeName As String, ByVal identityKey As String, ByVal classificationKey As String, ByVal model As DataCube.DataModel.Model)
        Dim tbl As DataCube.DataModel.Table = model.Tables(tableKey)
        Dim col As DataCube.DataModel.ColumnBase = tbl.Columns.Item(columnName)
        Dim attributeId As Identification.IdentityBase = IFC2x3.Identities.GetAttributeIdentity(attributeName, identityKey, classificationKey, col.Model)
        col.Identities.Add(attributeId)
        Dim classification = DC.Classifications.GetClassification("ClassificationName1", tbl.Cube)
        col.Classifications.Add(classification)
    End Sub

    ''' <summary>
    ''' Returns the created column. The attribute identity always comes from the IFC2x3 helper,
    ''' whatever the flags say. Only the source lookups depend on attributeDeleted and
    ''' entityRenamed.
    ''' </summary>
    Private Shared Function AddAttribute(ByVal entityName As String, ByVal attributeName As String, ByVal identityKey As String, ByVal classificationKey As String, ByVal sourceEntityName As String, ByVal sourceAttributeName As String, ByVal attributeDeleted As Boolean, ByVal entityRenamed As Boolean, ByVal model As DataCube.DataModel.Model) As DataCube.DataModel.ColumnBase

        Dim cube = model.Cube

        'Add attribute identity
        Dim tb = model.Tables(IFC2x3.Identities.GetEntityIdentityKey(entityName))
        Dim attributeId As Identification.IdentityBase = IFC2x3.Identities.GetAttributeIdentity(attributeName, identityKey, classificationKey, model)

        'Get source identity for attribute
        Dim srcIdentityKey As Identification.IdentityBase
        ' Only when both flags are true is the source key built with the unqualified Identities
        ' helper. For example, attributeDeleted True with entityRenamed False still uses the
        ' IFC2x3 key.
        If attributeDeleted AndAlso entityRenamed Then
            srcIdentityKey = cube.Identities.Item(Identities.GetAttributeIdentityKey(sourceEntityName, sourceAttributeName))
        Else
            srcIdentityKey = cube.Identities.Item(IFC2x3.Identities.GetAttributeIdentityKey(sourceEntityName, sourceAttributeName))
        End If

        'Get inheritanceHierarchy
        Dim cls As Identification.ClassificationBase
        ' A deleted attribute takes its inheritance hierarchy key from the unqualified
        ' Classifications helper. Any other attribute uses the IFC2x3 helper. The key is always
        ' based on sourceEntityName.
        If attributeDeleted Then
            cls = cube.Classifications.Item(Classifications.GetInheritanceHierarchyKey(sourceEntityName))
        Else
            cls = cube.Classifications.Item(IFC2x3.Classifications.GetInheritanceHierarchyKey(sourceEntityName))
        End If

        'Get propagation identity for inverse attribute
        Dim prpIdentityKey As Identification.IdentityBase
        ' The source entity's identity is fetched only when no hierarchy was found, and it becomes
        ' the column's propagation identity. When a hierarchy exists, the propagation identity
        ' stays Nothing and is not used.
        If cls Is Nothing Then
            If attributeDeleted Then
                prpIdentityKey = cube.Identities.Item(Identities.GetEntityIdentityKey(sourceEntityName))
            Else
                prpIdentityKey = cube.Identities.Item(IFC2x3.Identities.GetEntityIdentityKey(sourceEntityName))
            End If
        Else
            prpIdentityKey = Nothing
        End If


        'Add Column
        Dim col As DataCube.DataModel.ColumnBase
        ' Columns.Add is called with either the hierarchy or the propagation identity, never both.
        ' The source identity is passed in both cases.
        If cls Is Nothing Then
            col = tb.Columns.Add(attributeId, prpIdentityKey, srcIdentityKey)
        Else
            col = tb.Columns.Add(attributeId, cls, srcIdentityKey)
        End If

        ' Every column created here carries the same two classifications, the express inverse one
        ' and the named one, whichever branch built it.
        col.Classifications.Add(DC.Classifications.GetExpressInverseClassification(cube))
        col.Classifications.Add(DC.Classifications.GetClassification("ClassificationName1", cube))

        Return col

    End Function


    ''' <summary>
    ''' Dictionary.Add throws on a duplicate key, so these subs fail on a dictionary that already
    ''' holds any of their keys, including a second call on the same dictionary. Values may repeat:
    ''' RelationKey1, 2, 7 and 9 all map to RelatedValue1.
    ''' </summary>
    Public Shared Sub AddDeletedToRelRelatedDictionary(ByVal dict As Dictionary(Of String, String))
        dict.Add("RelationKey1", "RelatedValue1")
        dict.Add("RelationKey2", "RelatedValue1")
        dict.Add("RelationKey3", "RelatedValue2")
        dict.Add("RelationKey4", "RelatedValue2")
        dict.Add("RelationKey5", "RelatedValue3")
        dict.Add("RelationKey6", "RelatedValue4")
        dict.Add("RelationKey7", "RelatedValue1")
        dict.Add("RelationKey8", "RelatedValue5")
        dict.Add("RelationKey9", "RelatedValue1")
    End Sub

    ''' <summary>
    ''' Uses the same nine keys as the related dictionary, so one relation key can look up both its
    ''' related and its relating value.
    ''' </summary>
    Public Shared Sub AddDeletedToRelRelatingDictionary(ByVal dict As Dictionary(Of String, String))
        dict.Add("RelationKey1", "RelatingValue1")
        dict.Add("RelationKey2", "RelatingValue1")
        dict.Add("RelationKey3", "RelatingValue2")
        dict.Add("RelationKey4", "RelatingValue3")
        dict.Add("RelationKey5", "RelatingValue4")
        dict.Add("RelationKey6", "RelatingValue5")
        dict.Add("RelationKey7", "RelatingValue6")
        dict.Add("RelationKey8", "RelatingValue7")
        dict.Add("RelationKey9", "RelatingValue1")
    End Sub

    ''' <summary>
    ''' Adds seventeen keys, some of which share a value. Keys 3 and 16, keys 6 and 7, and keys 11
    ''' and 12 each map to one common value.
    ''' </summary>
    Public Shared Sub AddDeletedToRelAttributeDictionary(ByVal dict As Dictionary(Of String, String))
        dict.Add("AttributeKey1", "AttributeValue1")
        dict.Add("AttributeKey2", "AttributeValue2")
        dict.Add("AttributeKey3", "AttributeValue3")
        dict.Add("AttributeKey4", "AttributeValue4")
        dict.Add("AttributeKey5", "AttributeValue5")
        dict.Add("AttributeKey6", "AttributeValue6")
        dict.Add("AttributeKey7", "AttributeValue6")
        dict.Add("AttributeKey8", "AttributeValue7")
        dict.Add("AttributeKey9", "AttributeValue8")
        dict.Add("AttributeKey10", "AttributeValue9")
        dict.Add("AttributeKey11", "AttributeValue10")
        dict.Add("AttributeKey12", "AttributeValue10")
        dict.Add("AttributeKey13", "AttributeValue11")
        dict.Add("AttributeKey14", "AttributeValue12")
        dict.Add("AttributeKey15", "AttributeValue13")
        dict.Add("AttributeKey16", "AttributeValue3")
        dict.Add("AttributeKey17", "AttributeValue14")
    End Sub

#End Region


End Class
End Namespace
