Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.Libraries.MVD
Imports Xunit

Public Class MvdIdentityTests

    ''' <summary>
    ''' GetMvdIfc2x3BindingIdentity finds a table's IFC2x3 binding identity among its identities and
    ''' passes over a plain MVD identity (IsMvdIfc2x3BindingIdentity tells the two apart).
    ''' </summary>
    <Fact>
    Public Sub BindingIdentityOfATableIsToldApartFromItsPlainMvdIdentity()
        Dim model As DataModel.Model = New Cube().Models.Add()
        Dim table As DataModel.Table = model.Tables.Add(Identities.GetIdentity(Identities.KEY_BLIS006, model))
        Assert.Null(Ifc2x3BindingIdentities.GetMvdIfc2x3BindingIdentity(table))

        Dim binding As Identification.SemanticIdentity = Ifc2x3BindingIdentities.GetIdentity(Ifc2x3BindingIdentities.KEY_ATC000, model)
        table.Identities.Add(binding)

        Assert.Same(binding, Ifc2x3BindingIdentities.GetMvdIfc2x3BindingIdentity(table))
    End Sub

End Class
