' Typed wrapper for rows of the "Ifc2x3::IfcTendonAnchor" table that adds no attributes of its
' own. Every value it exposes comes from IfcReinforcingElement, and its constructors either wrap a
' given Row or bind to the model's table.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcTendonAnchor
    Inherits IfcReinforcingElement


#Region "Constructors"

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As DataModel.Model)
        MyBase.New(True)
        Const NAME As String = "Ifc2x3::IfcTendonAnchor"
        Dim tv As DataModel.Table = model.Tables(NAME)
        SetTable(tv, False)
    End Sub

#End Region 'Constructors


#Region "Values"

#End Region 'Values

End Class
End Namespace
