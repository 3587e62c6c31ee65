' Adds a Representation column to the IfcProduct table of a model. It finds the table by an entity
' identity key, resolves the column's identity by its DC name against the same model, and adds a
' string column under that identity.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns

Namespace simplebim.Developer.Core.Libraries.IFC2x3
Partial Public Class Tables

#Region "Add geometry columns"

    Public Shared Sub AddGeometryInliningColumns(model As Model)

        Dim entityName As String = "IfcProduct"
        Dim identifierRepresentation As Core.DataCube.Identification.IdentityBase
        Dim identifierLocalPlacement As Core.DataCube.Identification.IdentityBase
        Dim identifierBIM1Volume As Core.DataCube.Identification.IdentityBase

        ' The table is taken from model.Tables by the key that Identities builds from the entity
        ' name, so the model is expected to already hold an IfcProduct table.
        Dim tableIfcProduct As Table = model.Tables(Identities.GetEntityIdentityKey(entityName))
        identifierRepresentation = Libraries.DC.Identities.GetIdentity("DC:Representation", model)
        identifierLocalPlacement = Libraries.DC.Identities.GetIdentity("DC:LocalPlacement", model)
        identifierBIM1Volume = Libraries.DC.Identities.GetIdentity("DC:Volume", model)
        tableIfcProduct.Columns.Add(identifierRepresentation, ColumnType.String, Core.DataCube.AggregationType.First)

    End Sub

#End Region

End Class
End Namespace
