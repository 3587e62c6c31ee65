Option Explicit On
Option Strict On

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.Migration

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    ''' <summary>
    ''' Defines the local placement of a product as a refinement of the placement of its container (the object related to the product by the nesting relationship), or within the world coordinate system if the product is not contained by a nest. It provides the transformation required to place the product into the space of its container.
    ''' </summary>
    Public Class IfcLocalPlacement
        Inherits IfcObjectPlacement

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Runs the base flag constructor first, then binds to the local placement table.
        ''' </summary>
        Public Sub New(ByVal model As DataCube.DataModel.Model)
            MyBase.New(True)
            Dim table As Table = model.Tables.Item(HyperLink.LocalPlacementTable)
            SetTable(table, False)
        End Sub

        ''' <summary>
        ''' Placement relative to which the relative placement is defined.
        ''' </summary>
        Public Property PlacementRelTo() As IfcObjectPlacement
            Get
                ' Returns Nothing when the wrapper is not an IfcObjectPlacement. Another
                ' IfcLocalPlacement qualifies, so placements can chain, and nothing here checks
                ' for cycles.
                Return TryCast(GetWrapper(Me.GetReferencedRow(HyperLink.LocalPlacement_PlacementRelTo)), IfcObjectPlacement)
            End Get
            Set(ByVal Value As IfcObjectPlacement)
                ' Passing Nothing clears the reference, which detaches the placement from its
                ' container.
                SetReferencedRow(HyperLink.LocalPlacement_PlacementRelTo, If(Value Is Nothing, Nothing, Value.Row))
            End Set
        End Property


        ''' <summary>
        ''' Relative placement to which the placement of the object in the local coordinate system is defined.
        ''' </summary>
        Public Property RelativePlacement() As Ifc2x3Base
            Get
                ' Untyped like the other Ifc2x3Base references, so callers must check the wrapper
                ' type themselves.
                Return GetWrapper(Me.GetReferencedRow(HyperLink.LocalPlacement_RelativePlacement))
            End Get
            Set(ByVal Value As Ifc2x3Base)
                SetReferencedRow(HyperLink.LocalPlacement_RelativePlacement, Value.Row)
            End Set
        End Property

    End Class

End Namespace
