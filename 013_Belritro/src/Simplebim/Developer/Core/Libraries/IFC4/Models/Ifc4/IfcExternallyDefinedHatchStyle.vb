' Concrete IfcExternalReference bound to the "IfcExternallyDefinedHatchStyle" table; it adds no
' columns of its own.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcExternallyDefinedHatchStyle
    Inherits IfcExternalReference
    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub
    Public Sub New(model As Model)
        ' This goes through the flag constructor of IfcExternalReference, which ignores True and
        ' calls the parameterless base.
        MyBase.New(True)
        Dim table = model.Tables("IfcExternallyDefinedHatchStyle")
        SetTable(table, False)
    End Sub
End Class
End Namespace
