' Wraps a placement record that links to a virtual grid intersection and to a reference direction,
' both held as references to other rows. Each reference is read through the wrapper factory and
' written back as the referenced object's Row.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4


    Public Class IfcGridPlacement
        Inherits IfcObjectPlacement
        '-------------------------------------------------------------------------------'
        '===============================================================================
        '   CONSTRUCTOR
        '===============================================================================
        Public Sub New(ByVal Row As Row)
            MyBase.New(Row)
        End Sub
        Public Sub New(model As Model)
            MyBase.New(True)
            SetTable(model.Tables.Item(469852), False)
        End Sub


        '===============================================================================
        '   ATTRIBUTES
        '===============================================================================
        'ENTITY INHERITED ATTRIBUTES


        'ENTITY ATTRIBUTES
        Public Property PlacementLocation() As IfcVirtualGridIntersection
            Get
                Dim wrapper = Factory.GetWrapper(GetReferencedRow(67424))
                ' A referenced row that wraps to any other type reads as Nothing, the same as no
                ' reference.
                If Not wrapper Is Nothing AndAlso TypeOf wrapper Is IfcVirtualGridIntersection Then
                    Return wrapper
                Else
                    Return Nothing
                End If
            End Get
            Set(value As IfcVirtualGridIntersection)
                SetReferencedRow(67424, value.Row)
            End Set
        End Property
        Public Property PlacementRefDirection() As Ifc4Base
            Get
                ' Unlike PlacementLocation, no type check is done here: whatever the factory gives
                ' for key 67506 is returned unchanged as Ifc4Base.
                Return Factory.GetWrapper(GetReferencedRow(67506))
            End Get
            Set(value As Ifc4Base)
                ' The value's Row is read directly, so the value must be non-Nothing.
                SetReferencedRow(67506, value.Row)
            End Set
        End Property

        'ENTITY INVERSE ATTRIBUTES
    End Class


End Namespace
