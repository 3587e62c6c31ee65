' Abstract wrapper for a surface formed by sweeping a profile. It follows the swept solid pattern,
' with two row references, each resolved through Factory.GetWrapper and filtered by type. Concrete
' subclasses bind to rows or tables through the two protected constructors.
Imports System
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Reader

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Public MustInherit Class IfcSweptSurface
        Inherits IfcSurface

        Protected Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Protected Sub New(ByVal dummy As Boolean)
            MyBase.New(dummy)
        End Sub



        Public Property SweptCurve As IfcProfileDef
            Get
                ' Returns Nothing if the wrapper is missing or is not an IfcProfileDef.
                Dim TheRow = GetReferencedRow("_116582")
                Dim Entity As Ifc4Base = Factory.GetWrapper(TheRow)
                If Entity IsNot Nothing AndAlso TypeOf Entity Is IfcProfileDef Then
                    Return DirectCast(Entity, IfcProfileDef)
                Else
                    Return Nothing
                End If

            End Get
            Set(ByVal value As IfcProfileDef)
                ' Because value.Row is dereferenced, value must not be Nothing.
                SetReferencedRow("_116582", value.Row)

            End Set
        End Property



        Public Property Position As IfcAxis2Placement3D
            Get
                ' Same lookup as SweptCurve, but against its own column key and filtered to
                ' IfcAxis2Placement3D.
                Dim TheRow = GetReferencedRow("_69576")
                Dim Entity As Ifc4Base = Factory.GetWrapper(TheRow)
                If Entity IsNot Nothing AndAlso TypeOf Entity Is IfcAxis2Placement3D Then
                    Return DirectCast(Entity, IfcAxis2Placement3D)
                Else
                    Return Nothing
                End If

            End Get
            Set(ByVal value As IfcAxis2Placement3D)
                SetReferencedRow("_69576", value.Row)

            End Set
        End Property



    End Class

End Namespace
