' Extends IfcExtrudedAreaSolid with an end profile reference, so a tapered solid carries
' everything the base exposes plus EndSweptArea.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Public Class IfcExtrudedAreaSolidTapered
    Inherits IfcExtrudedAreaSolid

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub
    Sub New(model As Model)
        ' Goes through the parent's protected Boolean constructor, so the parent's table is never
        ' looked up and only this class's table is set.
        MyBase.New(True)
        Dim tbl As Table
        tbl = model.Tables(__CTE72)
        SetTable(tbl, False)
    End Sub

    Public Property EndSweptArea As IfcProfileDef
        Set(value As IfcProfileDef)
            SetReferencedRow(__CTE73, value.Row)
        End Set
        Get
            Dim obj = Factory.GetWrapper(GetReferencedRow(__CTE73))
            If Not obj Is Nothing AndAlso TypeOf obj Is IfcProfileDef Then
                Return obj
            Else
                Return Nothing
            End If
        End Get
    End Property

End Class

End Namespace
