' Wraps a table row as a vertex with no attributes of its own; the protected Boolean constructor
' lets subclasses such as IfcVertexPoint pass True to the base before binding their own table.
Option Strict Off

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Core.Libraries.DC

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
     
Public Class IfcVertex
    Inherits IfcTopologicalRepresentationItem

    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub
    
    Protected Sub New(ByVal dummy As Boolean)
        MyBase.New(dummy)
    End Sub
    
    Public Sub New(ByVal model As Model)
        MyBase.New(True)
        Dim t As Table = model.Tables(1000538)
        SetTable(t, False)
    End Sub


End Class
End Namespace
