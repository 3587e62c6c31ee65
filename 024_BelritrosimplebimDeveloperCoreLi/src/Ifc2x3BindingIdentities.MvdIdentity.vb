' Recognises and looks up MVD IFC2x3 binding identities on data-model tables and columns. One
' predicate decides membership in two stages, and the lookup helpers scan an item's identities
' with it, stopping at the first match.
Imports System.Runtime.CompilerServices
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Partial Public Class Ifc2x3BindingIdentities

    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Shared Function IsMvdIfc2x3BindingIdentity(item As SemanticIdentity) As Boolean
        ' Both stages must pass: the identity's source key must be among Identities.SourceKeys,
        ' then its own key must be in Keys.
        If Not Identities.SourceKeys.Contains(item.Source.SourceKey) Then Return False
        Return Keys.Contains(item.SourceKey)
    End Function

    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Overloads Shared Function HasMvdIfc2x3BindingIdentity(item As ColumnBase) As Boolean
        For Each i As IdentityBase In item.Identities
            ' AndAlso keeps identities that are not SemanticIdentity from reaching the predicate.
            If TypeOf i Is SemanticIdentity AndAlso IsMvdIfc2x3BindingIdentity(i) Then
                Return True
            End If
        Next
        Return False
    End Function

    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Shared Function GetMvdIfc2x3BindingIdentity(item As Table) As SemanticIdentity
        For Each i As IdentityBase In item.Identities
            If TypeOf i Is SemanticIdentity AndAlso IsMvdIfc2x3BindingIdentity(i) Then
                ' Returns the first match in collection order; any later matches are ignored.
                Return i
            End If
        Next
        Return Nothing
    End Function

    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Shared Function GetMvdIfc2x3BindingIdentity(item As ColumnBase) As SemanticIdentity
        For Each i As IdentityBase In item.Identities
            If TypeOf i Is SemanticIdentity AndAlso IsMvdIfc2x3BindingIdentity(i) Then
                Return i
            End If
        Next
        ' Nothing when no identity matches, including when the collection is empty.
        Return Nothing
    End Function
End Class
