Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.Libraries.MVD
Imports Xunit

Public Class MvdIdentityTests

    <Fact>
    Public Sub TableAddedUnderAnMvdIdentityIsFoundByIt()
        Dim model As DataModel.Model = New Cube().Models.Add()

        Dim identity As Identification.SemanticIdentity = Identities.GetIdentity(Identities.KEY_BLIS006, model)
        ' With a capacity: the overload without one hands -1 to the column dictionary, which throws (a part
        ' 010 fault, filed in its requests).
        Dim table As DataModel.Table = model.Tables.Add(identity, 4)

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
