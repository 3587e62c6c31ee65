' Wraps a table row as a virtual element, adding no attributes to IfcElement; its model
' constructor only binds the object to this type's table.
Option Strict Off

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.DC

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
     
Public Class IfcVirtualElement
    Inherits IfcElement

    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub
    
    Public Sub New(ByVal model As Model)
        MyBase.New(True)
        Dim t As Table = model.Tables(1000968)
        SetTable(t, False)
    End Sub


End Class
End Namespace
