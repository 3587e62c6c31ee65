' Wraps a table row as a vertex placed at a point, extending IfcVertex with one reference to an
' IfcPoint.
Option Strict Off

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.DC

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
     
Public Class IfcVertexPoint
    Inherits IfcVertex

    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub
    
    Public Sub New(ByVal model As Model)
        ' True selects the protected IfcVertex constructor; SetTable then binds the object to this
        ' type's table from the model.
        MyBase.New(True)
        Dim t As Table = model.Tables(1000684)
        SetTable(t, False)
    End Sub


    Public Property VertexGeometry() As IfcPoint
        Get
            Dim wrapper = Factory.GetWrapper(GetReferencedRow(1000730))
            If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcPoint Then Return DirectCast(wrapper, IfcPoint) Else Return Nothing
        End Get
        Set(value As IfcPoint)
            ' value must not be Nothing, since its Row is read directly.
            SetReferencedRow(1000730, value.Row)
        End Set
    End Property


End Class
End Namespace
