Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    ''' <summary>
    ''' Abstract base for IFC products: each reference property reads a row linked from this
    ''' object's row, wraps it through Factory, and returns it only when the wrapper has the
    ''' expected type.
    ''' </summary>
    Public MustInherit Class IfcProduct
        Inherits IfcObject

        ''' <summary>
        ''' Wraps an existing data cube row by passing it straight to the IfcObject constructor.
        ''' </summary>
        Protected Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Protected Sub New(ByVal dummy As Boolean)
            MyBase.New(dummy)
        End Sub

        ''' <summary>
        ''' Nothing when no wrapper results or the wrapper is not an object placement.
        ''' </summary>
        Public Property ObjectPlacement As IfcObjectPlacement
            Get

                ' NameOf makes the reference key the property name, so renaming the property
                ' changes which reference is read and written.
                Dim oReferencedRow As Row = Me.GetReferencedRow(NameOf(ObjectPlacement))

                Dim oWrapper As Ifc4Base = Factory.GetWrapper(oReferencedRow)
                ' A referenced row that wraps as some other Ifc4Base subtype gives Nothing here
                ' instead of a failing cast.
                If oWrapper IsNot Nothing AndAlso TypeOf oWrapper Is IfcObjectPlacement Then
                    Return CType(oWrapper, IfcObjectPlacement)
                End If

                Return Nothing

            End Get
            Set(ByVal value As IfcObjectPlacement)
                ' Nothing clears the reference.
                Me.SetReferencedRow(NameOf(ObjectPlacement), If(value IsNot Nothing, value.Row, Nothing))
            End Set
        End Property

        ''' <summary>
        ''' Same pattern: Nothing unless the referenced row wraps as a product representation.
        ''' </summary>
        Public Property Representation As IfcProductRepresentation
            Get

                ' The key is "Representation", the same one the setter writes.
                Dim oReferencedRow As Row = Me.GetReferencedRow(NameOf(Representation))

                Dim oWrapper As Ifc4Base = Factory.GetWrapper(oReferencedRow)
                ' Only IfcProductRepresentation wrappers (or subclasses) pass this test.
                If oWrapper IsNot Nothing AndAlso TypeOf oWrapper Is IfcProductRepresentation Then
                    Return CType(oWrapper, IfcProductRepresentation)
                End If

                Return Nothing

            End Get
            Set(ByVal value As IfcProductRepresentation)
                ' Nothing clears the reference.
                Me.SetReferencedRow(NameOf(Representation), If(value IsNot Nothing, value.Row, Nothing))
            End Set
        End Property

    End Class

End Namespace
