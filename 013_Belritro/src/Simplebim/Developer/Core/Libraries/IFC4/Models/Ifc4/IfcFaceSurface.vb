' Wraps a Row as a face that also references an IfcSurface and holds a nullable same-sense flag,
' on top of the Bounds list inherited from IfcFace. Its model constructor uses IfcFace's protected
' Boolean constructor, so only its own table is set.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Public Class IfcFaceSurface
    Inherits IfcFace
    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub
    Protected Sub New(dummy As Boolean)
        MyBase.New(dummy)
    End Sub
    Sub New(model As Model)
        MyBase.New(True)
        Dim tbl As Table
        tbl = model.Tables(__CTE16)
        SetTable(tbl, False)
    End Sub

    Public Property FaceSurface As IfcSurface
        Set(value As IfcSurface)
            ' Throws if value is Nothing, since its Row is read first.
            SetReferencedRow(__CTE77, value.Row)
        End Set
        Get
            Dim obj = Factory.GetWrapper(GetReferencedRow(__CTE77))
            If Not obj Is Nothing AndAlso TypeOf obj Is IfcSurface Then
                Return obj
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public Property SameSense As Boolean?
        Set(value As Boolean?)
            SetBooleanValueIfChanged(__CTE78, value)
        End Set
        Get
            Return GetBooleanValue(__CTE78)
        End Get
    End Property

End Class

End Namespace
