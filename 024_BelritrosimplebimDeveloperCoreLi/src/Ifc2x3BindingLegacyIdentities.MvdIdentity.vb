' Recognizes semantic identities whose source's key and own key both appear in the key sets held
' by Identities, and searches tables and columns for such identities. Each search walks the item's
' Identities in order, skips identities that are not SemanticIdentity, and stops at the first
' match.
Imports System.Runtime.CompilerServices
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Partial Public Class Ifc2x3BindingLegacyIdentities

#Region "Public Shared"

    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Shared Function IsMvdIfc2x3BindingLegacyIdentity(item As SemanticIdentity) As Boolean
        ' Both keys must match: the key of the identity's source and the identity's own key.
        ' A Nothing item throws.
        Return Identities.SourceKeys.Contains(item.Source.SourceKey) AndAlso Identities.Keys.Contains(item.SourceKey)
    End Function

    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Shared Function HasMvdIfc2x3BindingLegacyIdentity(item As ColumnBase) As Boolean
        ' An empty Identities collection gives False.
        For Each identity In item.Identities
            If TypeOf identity Is SemanticIdentity AndAlso IsMvdIfc2x3BindingLegacyIdentity(CType(identity, SemanticIdentity)) Then Return True
        Next
        Return False
    End Function

    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Shared Function GetMvdIfc2x3BindingLegacyIdentity(item As Table) As SemanticIdentity
        For Each identity In item.Identities
            ' Returns the first match in enumeration order, so later matching identities are never
            ' reached.
            If TypeOf identity Is SemanticIdentity AndAlso IsMvdIfc2x3BindingLegacyIdentity(CType(identity, SemanticIdentity)) Then Return CType(identity, SemanticIdentity)
        Next
        ' Nothing means no match, so callers must check before using the result.
        Return Nothing
    End Function

    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Shared Function GetMvdIfc2x3BindingLegacyIdentity(item As ColumnBase) As SemanticIdentity
        For Each identity In item.Identities
            ' Same search as the Table overload, run over a column's identities.
            If TypeOf identity Is SemanticIdentity AndAlso IsMvdIfc2x3BindingLegacyIdentity(CType(identity, SemanticIdentity)) Then Return CType(identity, SemanticIdentity)
        Next
        Return Nothing
    End Function

#End Region

End Class
