' Abstract wrapper over a row for a solid made by sweeping an area. Each of its two references is
' read by looking up the referenced row and asking Factory for that row's wrapper. Subclasses
' either wrap an existing row through the row constructor, or start without a row through the
' Boolean constructor and then choose their own table.
Imports System
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Reader

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Public MustInherit Class IfcSweptAreaSolid
        Inherits IfcSolidModel

        Protected Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Lets a subclass construct without an existing row and then bind itself to its own table
        ''' with SetTable.
        ''' </summary>
        Protected Sub New(ByVal dummy As Boolean)
            MyBase.New(dummy)
        End Sub



        Public Property SweptArea As IfcProfileDef
            Get
                ' Returns Nothing when no wrapper comes back or the wrapper is not an
                ' IfcProfileDef, so callers must check for Nothing.
                Dim TheRow = GetReferencedRow("_116514")
                Dim Entity As Ifc4Base = Factory.GetWrapper(TheRow)
                If Entity IsNot Nothing AndAlso TypeOf Entity Is IfcProfileDef Then
                    Return DirectCast(Entity, IfcProfileDef)
                Else
                    Return Nothing
                End If

            End Get
            Set(ByVal value As IfcProfileDef)
                ' value.Row is read directly, so value must not be Nothing.
                SetReferencedRow("_116514", value.Row)

            End Set
        End Property



        Public Property Position As IfcAxis2Placement3D
            Get
                Dim TheRow = GetReferencedRow("_69510")
                Dim Entity As Ifc4Base = Factory.GetWrapper(TheRow)
                If Entity IsNot Nothing AndAlso TypeOf Entity Is IfcAxis2Placement3D Then
                    Return DirectCast(Entity, IfcAxis2Placement3D)
                Else
                    Return Nothing
                End If

            End Get
            Set(ByVal value As IfcAxis2Placement3D)
                ' Writes to its own column key, separate from SweptArea; both setters dereference
                ' value the same way.
                SetReferencedRow("_69510", value.Row)

            End Set
        End Property



    End Class

End Namespace
