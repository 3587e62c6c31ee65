' Wraps a fastener row with no columns of its own; it is built either from an existing row or
' against the model's IfcFastener table.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    Public Class IfcFastener
        Inherits IfcElementComponent

        Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Protected, so subclasses can reach the base's Boolean constructor and then pick their
        ''' own table.
        ''' </summary>
        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub

        Sub New(model As Model)
            MyBase.New(True)
            Dim t = model.Tables(Tables.IfcFastener)
            Call SetTable(t, False)
        End Sub
    End Class

End Namespace
