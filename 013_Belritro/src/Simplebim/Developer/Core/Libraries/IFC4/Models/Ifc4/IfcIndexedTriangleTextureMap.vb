' Concrete triangle texture map wrapper. The model constructor passes True to the base and then
' binds the wrapper to the Ifc4IndexedTriangleTextureMap table.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcIndexedTriangleTextureMap
    Inherits IfcIndexedTextureMap

    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub


    Public Sub New(ByVal model As Model)
        MyBase.New(True)

        Me.SetTable(model.Tables("Ifc4IndexedTriangleTextureMap"), False)
    End Sub
End Class
End Namespace
