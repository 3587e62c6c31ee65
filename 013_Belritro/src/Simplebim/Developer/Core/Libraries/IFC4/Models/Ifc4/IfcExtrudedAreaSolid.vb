' Wraps a Row as an extruded area solid, exposing an extrusion direction reference and a nullable
' depth measure. Besides wrapping a row or binding to a model table, it offers a protected Boolean
' constructor so subclasses can skip this class's table lookup.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Public Class IfcExtrudedAreaSolid
    Inherits IfcSweptAreaSolid

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub
    ''' <summary>
    ''' Subclasses such as IfcExtrudedAreaSolidTapered call this instead of New(model), so only
    ''' their own table is set.
    ''' </summary>
    Protected Sub New(dummy As Boolean)
        MyBase.New(dummy)
    End Sub
    Sub New(model As Model)
        MyBase.New(True)
        Dim tbl As Table
        tbl = model.Tables(__CTE26)
        SetTable(tbl, False)
    End Sub

    Public Property ExtrudedDirection As IfcDirection
        Set(value As IfcDirection)
            SetReferencedRow(__CTE70, value.Row)
        End Set
        Get
            Dim obj = Factory.GetWrapper(GetReferencedRow(__CTE70))
            If Not obj Is Nothing AndAlso TypeOf obj Is IfcDirection Then
                Return obj
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public Property Depth As Double?
        Set(value As Double?)
            SetMeasureValueIfChanged(__CTE71, value)
        End Set
        Get
            Return GetMeasureValue(__CTE71)
        End Get
    End Property

End Class

End Namespace
