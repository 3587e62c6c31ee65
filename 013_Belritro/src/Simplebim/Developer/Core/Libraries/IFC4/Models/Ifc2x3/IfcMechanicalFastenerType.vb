' Wraps a mechanical fastener type row and adds nothing to IfcFastenerType except its own table
' binding in the model constructor.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    Public Class IfcMechanicalFastenerType : Inherits IfcFastenerType
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table = model.Tables(ProtectedStrings.Get(948092))
            SetTable(table, False)
        End Sub

    End Class

End Namespace
