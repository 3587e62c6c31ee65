' Wraps a profile properties row that holds a single reference, ProfileDefinition, to a profile
' definition wrapper. The getter returns Nothing unless the referenced row wraps to an
' IfcProfileDef.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public Class IfcProfileProperties
        Inherits IfcExtendedProperties

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)

            MyBase.New(True)

            Dim oTable As Table = model.Tables.Item(NameOf(IfcProfileProperties))
            Me.SetTable(oTable, False)

        End Sub

        Public Property ProfileDefinition As IfcProfileDef
            Get
                Dim oReferencedRow As Row = Me.GetReferencedRow(NameOf(ProfileDefinition))

                ' If the factory returns Nothing or a wrapper of another type, the getter returns
                ' Nothing.
                Dim oWrapper As Ifc4Base = Factory.GetWrapper(oReferencedRow)
                If oWrapper IsNot Nothing AndAlso TypeOf oWrapper Is IfcProfileDef Then
                    Return CType(oWrapper, IfcProfileDef)
                End If

                Return Nothing

            End Get
            Set(ByVal value As IfcProfileDef)
                ' Value must not be Nothing, because its Row is read directly.
                Me.SetReferencedRow(NameOf(ProfileDefinition), value.Row)
            End Set
        End Property

    End Class

End Namespace
