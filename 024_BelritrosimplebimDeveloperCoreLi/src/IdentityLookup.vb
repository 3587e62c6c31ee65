' Part 024: the lookups part 026 calls (Identities.GetIdentity, Identities.GetMvdIdentity,
' Ifc2x3BindingIdentities.GetIdentity) and the key overloads the legacy helpers hand on to
' (LegacyIdentities.CurrentIdentity.vb, Ifc2x3BindingLegacyIdentities.CurrentIdentity.vb), missing from the first commit.
' Identities live under the source KEY_SOURCE_MVD, which SourceKeys lists, so the Is*/Get* helpers
' recognise them.
Option Explicit On
Option Strict On

Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Partial Public Class Identities

    ''' <summary>
    ''' Returns the identity the model's cube holds under key, or adds one under the MVD source with
    ''' the key as its name. Nothing when the key belongs to an identity that is not semantic.
    ''' </summary>
    Public Shared Function GetIdentity(key As String, model As Model) As SemanticIdentity
        Dim identity As IdentityBase = Nothing
        If model.Cube.Identities.TryGetValue(key, identity) Then Return TryCast(identity, SemanticIdentity)
        Return model.Cube.Identities.Add(key, key, String.Empty, GetMvdIdentificationSource(model.Cube))
    End Function

    ''' <summary>
    ''' The first identity of the table that is an MVD identity, or Nothing.
    ''' </summary>
    Public Shared Function GetMvdIdentity(item As Table) As SemanticIdentity
        For Each i As IdentityBase In item.Identities
            Dim semantic As SemanticIdentity = TryCast(i, SemanticIdentity)
            If semantic IsNot Nothing AndAlso SourceKeys.Contains(semantic.Source.SourceKey) AndAlso Keys.Contains(i.SourceKey) Then Return semantic
        Next
        Return Nothing
    End Function

    Friend Shared Function GetMvdIdentificationSource(cube As Cube) As IdentificationSource
        Dim source As IdentificationSource = Nothing
        If cube.IdentificationSources.TryGetValue(KEY_SOURCE_MVD, source) Then Return source
        Return cube.IdentificationSources.Add(KEY_SOURCE_MVD, KEY_SOURCE_MVD, SemanticLevel.Organization, New Uri("urn:mvd"))
    End Function

End Class

Partial Public Class Ifc2x3BindingIdentities

    ''' <summary>
    ''' Returns the binding identity the model's cube holds under key, or adds it under the MVD source.
    ''' </summary>
    Public Shared Function GetIdentity(key As String, model As Model) As SemanticIdentity
        Return Identities.GetIdentity(key, model)
    End Function

End Class

Partial Public Class LegacyIdentities

    ''' <summary>
    ''' The current identity for a key, when the key is one of the current MVD keys; else Nothing
    ''' (the first commit holds no legacy-to-current table).
    ''' </summary>
    Public Shared Function GetCurrentGenericIdentity(key As String, model As Model) As SemanticIdentity
        If Not Identities.Keys.Contains(key) Then Return Nothing
        Return Identities.GetIdentity(key, model)
    End Function

End Class

Partial Public Class Ifc2x3BindingLegacyIdentities

    ''' <summary>
    ''' The current binding identity for a key, when the key is one of the current binding keys; else
    ''' Nothing (the first commit holds no legacy-to-current table).
    ''' </summary>
    Public Shared Function GetCurrentIdentity(key As String, model As Model) As SemanticIdentity
        If Not Ifc2x3BindingIdentities.Keys.Contains(key) Then Return Nothing
        Return Ifc2x3BindingIdentities.GetIdentity(key, model)
    End Function

End Class
