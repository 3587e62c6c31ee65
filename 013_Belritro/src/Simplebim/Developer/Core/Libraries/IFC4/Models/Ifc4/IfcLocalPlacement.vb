' Wraps a local placement row with two references. PlacementRelTo is typed as another
' IfcObjectPlacement and may be set to Nothing. RelativePlacement is returned as the untyped base
' wrapper. Both read the referenced row back through Factory.GetWrapper.
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.FactoryIfc4
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public Class IfcLocalPlacement
        Inherits IfcObjectPlacement

        Public Sub New(ByVal row As Row)

            MyBase.New(row)

        End Sub

        Public Sub New(ByVal model As Model)

            MyBase.New(True)
            Dim table As Table = model.Tables(IfcLocalPlacementTable)
            SetTable(table, False)

        End Sub

        Public Property PlacementRelTo() As IfcObjectPlacement

            Get
                Dim value As Ifc4Base = Factory.GetWrapper(GetReferencedRow(IfcLocalPlacementPlacementRelToName))
                If (value IsNot Nothing) AndAlso TypeOf value Is IfcObjectPlacement Then Return DirectCast(value, IfcObjectPlacement) Else Return Nothing
            End Get
            Set(ByVal value As IfcObjectPlacement)

                ' Unlike the other reference setters, this one accepts Nothing and passes it on to
                ' SetReferencedRow as Nothing. Any other value stores its Row.
                SetReferencedRow(IfcLocalPlacementPlacementRelToName, If(value IsNot Nothing, value.Row, Nothing))
            End Set
        End Property

        Public Property RelativePlacement() As Ifc4Base

            Get
                ' There is no TypeOf check, so whatever wrapper Factory.GetWrapper builds for the
                ' referenced row is returned. The setter below still needs a value that is not
                ' Nothing.
                Return Factory.GetWrapper(GetReferencedRow(IfcLocalPlacementRelativePlacementName))
            End Get
            Set(ByVal value As Ifc4Base)

                SetReferencedRow(IfcLocalPlacementRelativePlacementName, value.Row)
            End Set
        End Property

    End Class

End Namespace
