' Wraps a table row as a standard-case wall; it adds no attributes to IfcWall and reaches the base
' through the protected IfcWall constructor.
Option Strict Off

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.DC

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
     
Public Class IfcWallStandardCase
    Inherits IfcWall

    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub
    
    Public Sub New(ByVal model As Model)
        MyBase.New(True)
        Dim t As Table = model.Tables(1001328)
        SetTable(t, False)
    End Sub


End Class
End Namespace
