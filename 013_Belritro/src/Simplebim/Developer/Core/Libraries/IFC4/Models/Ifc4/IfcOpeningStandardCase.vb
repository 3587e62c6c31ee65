' Wraps an opening record in a Row; built from a Model, it first runs the IfcOpeningElement
' constructor with True, then binds itself to model.Tables(17) through SetTable with False.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Application.Application
Imports Belritro.Simplebim.Developer.Core.Application.Interfaces

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Partial Public Class IfcOpeningStandardCase
        Inherits IfcOpeningElement

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables(17)
            Me.SetTable(table, False)
        End Sub

    End Class
End Namespace
