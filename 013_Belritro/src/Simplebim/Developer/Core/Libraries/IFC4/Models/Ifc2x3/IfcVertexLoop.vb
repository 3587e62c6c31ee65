' Wraps a table row as a loop made of one vertex, whose reference becomes an IfcVertex wrapper on
' read and is stored as that wrapper's row on write.
Option Strict Off

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.DC

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
     
Public Class IfcVertexLoop
    Inherits IfcLoop

    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub
    
    Public Sub New(ByVal model As Model)
        MyBase.New(True)
        Dim t As Table = model.Tables(1000574)
        SetTable(t, False)
    End Sub


    Public Property LoopVertex() As IfcVertex
        Get
            ' Any wrapper derived from IfcVertex, such as IfcVertexPoint, passes the type test;
            ' other types give Nothing.
            Dim wrapper = Factory.GetWrapper(GetReferencedRow(1000618))
            If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcVertex Then Return DirectCast(wrapper, IfcVertex) Else Return Nothing
        End Get
        Set(value As IfcVertex)
            SetReferencedRow(1000618, value.Row)
        End Set
    End Property


End Class
End Namespace
