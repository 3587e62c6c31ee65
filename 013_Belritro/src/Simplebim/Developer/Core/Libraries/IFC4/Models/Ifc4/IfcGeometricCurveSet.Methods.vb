' Wraps curve sets as rows of their own table. All set behaviour, including the Elements list,
' comes from IfcGeometricSet.
Imports Belritro.Simplebim.Developer.Core.DataCube

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Public Class IfcGeometricCurveSet
    Inherits IfcGeometricSet

#Region "Constructors"

    Public Sub New(row As DataModel.Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
        MyBase.New(True)
        Dim tb = model.Tables(IFC_GEOMETRICCURVESET_TABLE_NAME)
        SetTable(tb, False)
    End Sub

#End Region

End Class
End Namespace
