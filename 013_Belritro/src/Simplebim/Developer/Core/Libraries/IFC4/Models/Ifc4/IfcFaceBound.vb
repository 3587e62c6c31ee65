' Wraps a Row as a face bound: one IfcLoop reference plus a nullable orientation flag. Its
' protected Boolean constructor lets IfcFaceOuterBound set its own table instead.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcFaceBound
    Inherits IfcTopologicalRepresentationItem

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub
    Protected Sub New(dummy As Boolean)
        MyBase.New(dummy)
    End Sub

    Sub New(model As Model)
        MyBase.New(True)
        Dim tbl As Table
        tbl = model.Tables(__CTE14)
        SetTable(tbl, False)
    End Sub

    Public Property Bound As IfcLoop
        Set(value As IfcLoop)
            SetReferencedRow(__CTE75, value.Row)
        End Set
        Get
            ' Nothing is returned whenever the wrapper is missing or is not an IfcLoop, so callers
            ' must check before use.
            Dim obj = Factory.GetWrapper(GetReferencedRow(__CTE75))
            If Not obj Is Nothing AndAlso TypeOf obj Is IfcLoop Then
                Return obj
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Nothing is a valid value here, distinct from False.
    ''' </summary>
    Public Property Orientation As Boolean?
        Set(value As Boolean?)
            SetBooleanValueIfChanged(__CTE76, value)
        End Set
        Get
            Return GetBooleanValue(__CTE76)
        End Get
    End Property

End Class
End Namespace
