Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Simplebim.Developer.Core.Libraries.IFC4
Partial Public Class CubeLayerUpgradeIfc2x3ModelToIfc4

    ''' <summary>
    ''' The IFC4 tables the upgrade adds, every one with the given table type.
    ''' </summary>
    Private Function GetModelHierarchy(tableType As TableType) As Dictionary(Of String, TableType)
        Return Tables.GetTableTypeDictionary(tableType, False)
    End Function

    ''' <summary>
    ''' Drops the names that are no IFC4 entity (enumerations, selects and IFC2x3-only names: no
    ''' EntityKeys member), so that no empty dummy table is made for them.
    ''' </summary>
    Private Sub RemoveDummyColumns(modelHierarchy As Dictionary(Of String, TableType))
        For Each name In modelHierarchy.Keys.ToList()
            If GetType(EntityKeys).GetField(name) Is Nothing Then modelHierarchy.Remove(name)
        Next
    End Sub

    ''' <summary>
    ''' IFC4 keeps the curve, point, point eccentricity and surface connection geometries (the port
    ''' geometry is gone): their IFC2x3 tables and columns get the IFC4 entity and attribute
    ''' identities, so IFC4 readers find the existing rows.
    ''' </summary>
    Private Sub UpgradeConnectionGeometries(model As Model)
        For Each entityName In {"IfcConnectionCurveGeometry", "IfcConnectionPointGeometry", "IfcConnectionPointEccentricity", "IfcConnectionSurfaceGeometry"}
            Dim table As Table = Nothing
            If Not model.Tables.TryGetTable(IFC2x3.Identities.GetEntityIdentityKey(entityName), table) Then Continue For
            AddIfc4Identities(table.Identities, IFC2x3.Identities.GetEntityIdentityKey(""), Identities.GetEntityIdentityKey(""), False)
            For Each column In table.Columns
                AddIfc4Identities(column.Identities, IFC2x3.Identities.GetEntityIdentityKey(""), Identities.GetEntityIdentityKey(""), False)
            Next
        Next
    End Sub

    ''' <summary>
    ''' The jump columns the IFC2x3 model already has get the IFC4 jump identity of the same
    ''' entity and attribute, so Jump.AddJumpColumns keeps them and adds only the jumps that are new.
    ''' </summary>
    Private Sub AddNewJumps(model As Model)
        Dim ifc2x3Prefix = IFC2x3.Identities.GetJumpAttributeIdentityKey("", "").TrimEnd("."c)
        Dim ifc4Prefix = Identities.GetJumpAttributeIdentityKey("", "").TrimEnd("."c)
        For Each table In model.Tables
            For Each column In table.Columns
                AddIfc4Identities(column.Identities, ifc2x3Prefix, ifc4Prefix, False)
            Next
        Next
    End Sub

    ''' <summary>
    ''' The boolean list columns (IFC2x3 LIST OF BOOLEAN attributes) are renamed to the IFC4
    ''' attribute: the IFC4 identity takes the place of the IFC2x3 one.
    ''' </summary>
    Private Sub RenameBooleanLists(model As Model)
        For Each table In model.Tables
            For Each column In table.Columns
                If TypeOf column Is Columns.BooleanListColumn Then AddIfc4Identities(column.Identities, IFC2x3.Identities.GetEntityIdentityKey(""), Identities.GetEntityIdentityKey(""), True)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Removes the tables of the IFC2x3 entities IFC4 no longer has (no EntityKeys member).
    ''' </summary>
    Private Sub RemoveDeprecatedEntities(model As Model)
        Dim ifc2x3Prefix = IFC2x3.Identities.GetEntityIdentityKey("")
        Dim deprecated As New List(Of TableKey)
        For Each table In model.Tables
            For Each identity In table.Identities
                Dim name = If(identity.SourceKey IsNot Nothing AndAlso identity.SourceKey.StartsWith(ifc2x3Prefix), identity.SourceKey.Substring(ifc2x3Prefix.Length), ":")
                If Not name.Contains(":") AndAlso GetType(EntityKeys).GetField(name) Is Nothing Then deprecated.Add(table.Key)
            Next
        Next
        model.Tables.Remove(deprecated.Distinct())
    End Sub

    ''' <summary>
    ''' Gives the items (a table's or column's identities) the IFC4 identity of each IFC2x3 one whose
    ''' key is ifc2x3Prefix and a name without ":" (the key ifc4Prefix and the same name), where the
    ''' cube knows that key. With replace the IFC2x3 identity is dropped once the IFC4 one is there.
    ''' </summary>
    Private Shared Sub AddIfc4Identities(items As ItemIdentityCollection, ifc2x3Prefix As String, ifc4Prefix As String, replace As Boolean)
        For Each identity In items.ToList()
            Dim key As String = identity.SourceKey
            If key Is Nothing OrElse Not key.StartsWith(ifc2x3Prefix) OrElse key.Substring(ifc2x3Prefix.Length).Contains(":") Then Continue For
            Dim ifc4Key As String = ifc4Prefix & key.Substring(ifc2x3Prefix.Length)
            items.Add(ifc4Key)
            If replace AndAlso items.Contains(ifc4Key) Then items.Remove(identity)
        Next
    End Sub

End Class
End Namespace
