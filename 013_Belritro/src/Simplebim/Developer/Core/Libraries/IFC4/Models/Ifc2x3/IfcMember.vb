' Wraps a member row with nothing beyond IfcBuildingElement. The model constructor binds a new
' instance to its own table through the Boolean overload.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    Public Class IfcMember : Inherits IfcBuildingElement

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table = model.Tables(ProtectedStrings.Get(948160))
            SetTable(table, False)
        End Sub

    End Class
End Namespace
