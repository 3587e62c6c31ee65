Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.Libraries.MVD
Imports Xunit

Public Class MvdIdentityTests

    <Fact>
    Public Sub TableIdentityAddedAsFlatColumnLayerDoesIsFoundAsItsMvdIdentity()
        Dim model As DataModel.Model = New Cube().Models.Add()

        Dim identity As Identification.SemanticIdentity = Identities.GetIdentity(Identities.KEY_BLIS006, model)
        Dim table As DataModel.Table = model.Tables.Add(identity)

        Assert.Same(identity, Identities.GetIdentity(Identities.KEY_BLIS006, model))
        Assert.Same(identity, Identities.GetMvdIdentity(table))
    End Sub

    <Fact>
    Public Sub BindingIdentityIsToldApartFromPlainMvdIdentity()
        Dim model As DataModel.Model = New Cube().Models.Add()

        Dim binding As Identification.SemanticIdentity = Ifc2x3BindingIdentities.GetIdentity(Ifc2x3BindingIdentities.KEY_ATC000, model)
        Dim plain As Identification.SemanticIdentity = Identities.GetIdentity(Identities.KEY_BLIS006, model)

        Assert.True(Ifc2x3BindingIdentities.IsMvdIfc2x3BindingIdentity(binding))
        Assert.False(Ifc2x3BindingIdentities.IsMvdIfc2x3BindingIdentity(plain))
    End Sub

End Class
