' Adds inverse-attribute columns to the entity tables of a model, using the inverse dictionary
' returned by GetIfc2x3InverseDictionary. AddInverseAttributesToTables walks that dictionary
' entity by entity, finds each entity's table by its identity key and hands every inverse without
' a column to AddInverseColumn. AddInverseColumn links the new column to the related entity,
' through that entity's inheritance-hierarchy classification when the cube has one and through its
' entity identity otherwise. Both paths mark the column with the same two classifications.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC2x3

Namespace Simplebim.Developer.Core.Libraries.IFC4

    Partial Public Class Tables

#Region "Directives"

#End Region

#Region "Public Fields"

#End Region

#Region "Private Fields"

#End Region

#Region "Public Constructors"

#End Region

#Region "Protected Constructors"

#End Region

#Region "Public Functions"

#End Region

#Region "Friend Functions"

#End Region

#Region "Private Functions"

        ''' <summary>
        ''' Builds one inverse column. Its identity comes from the inverse attribute's IFC name, and
        ''' its column identity from the related entity and attribute it reads back through. An
        ''' inverse on entity A that resolves through attribute Y of entity B gets identity A's
        ''' inverse name and column identity (B, Y). The caller discards the returned column.
        ''' </summary>
        Private Shared Function AddInverseColumn(ByVal attributeInverseIfcName As String,
                                                 ByVal entityName As String,
                                                 ByVal attributeName As String,
                                                 ByVal table As Table) As ColumnBase

            ' Variables

            Dim classification As ClassificationBase
            Dim entityIdentity As IdentityBase
            Dim column As ColumnBase
            Dim columnIdentity As IdentityBase

            ' Procedures

            classification = table.Cube.Classifications(Classifications.GetInheritanceHierarchyKey(entityName))
            ' The key uses the related entity and its attribute, not the entity owning the table.
            columnIdentity = table.Cube.Identities(Identities.GetAttributeIdentityKey(entityName, attributeName))

            ' Classification of the inverse column

            If (classification IsNot Nothing) Then

                ' The related entity has a hierarchy classification, so the column is scoped by
                ' that classification.
                column = table.Columns.Add(
                    identity:=AttributeIdentities.GetIdentity(
                        attributeIfcName:=attributeInverseIfcName,
                        cube:=table.Cube),
                    tableClassification:=classification,
                    columnIdentity:=columnIdentity)

                ' Classification of the inverse column

                column.Classifications.Add(
                    DC.Classifications.GetExpressInverseClassification(cube:=table.Cube))

                ' Both branches add the same pair in the same order: the Express inverse
                ' classification, then the IFC class classification.
                column.Classifications.Add(
                    DC.Classifications.GetClassification(key:=Globals.IfcClassId, cube:=table.Cube))

            Else

                ' No hierarchy classification exists, so the related entity's own identity scopes
                ' the column.
                entityIdentity = table.Cube.Identities(Identities.GetEntityIdentityKey(entityName))

                column = table.Columns.Add(
                    identity:=AttributeIdentities.GetIdentity(
                        attributeIfcName:=attributeInverseIfcName,
                        cube:=table.Cube),
                    tableIdentity:=entityIdentity,
                    columnIdentity:=columnIdentity)

                ' Classification of the inverse column

                column.Classifications.Add(
                    DC.Classifications.GetExpressInverseClassification(cube:=table.Cube))

                column.Classifications.Add(
                    DC.Classifications.GetClassification(
                        key:=Globals.IfcClassId,
                        cube:=table.Cube))

            End If

            ' Return values

            Return column

        End Function

#End Region

#Region "Public Subroutines"

        ''' <summary>
        ''' Adds to each entity table the model holds one inverse column per inverse attribute of
        ''' that entity (the inverse dictionary), unless the table has it already.
        ''' </summary>
        Public Shared Sub AddInverseAttributesToTables(ByVal model As Model)
            ' Each key is an entity name. Its value maps inverse attribute names to the related
            ' entity and the attribute on it.
            For Each entityInverses In GetIfc2x3InverseDictionary()
                Dim table As Table = Nothing
                ' Entities the model has no table for are skipped.
                If Not model.Tables.TryGetTable(Identities.GetEntityIdentityKey(entityInverses.Key), table) Then Continue For
                For Each inverse In entityInverses.Value
                    Dim column As ColumnBase = Nothing
                    ' The lookup uses the same identity AddInverseColumn assigns, so repeated runs
                    ' add no duplicate columns.
                    If Not table.TryGetColumn(AttributeIdentities.GetIdentity(attributeIfcName:=inverse.Key, cube:=table.Cube), column) Then
                        AddInverseColumn(inverse.Key, inverse.Value.InverseEntity, inverse.Value.AttributeOnInverseEntity, table)
                    End If
                Next
            Next
        End Sub

#End Region

#Region "Protected Subroutines"

#End Region

#Region "Friend Subroutines"

#End Region

#Region "Private Subroutines"

#End Region

    End Class

End Namespace
