' Abstract wrapper that exposes a product's placement and representation as typed objects over
' referenced rows of a DataCube model. Each getter follows the stored reference, asks Factory for
' a wrapper and returns it only when it has the expected type. Each setter stores the Row of the
' given wrapper. One constructor wraps an existing row; the flag constructor serves subclasses
' that bind their own table.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3


    Public MustInherit Class IfcProduct : Inherits IfcObject

        Protected Sub New(row As DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub


        'Attributes:
        '---------------------
        Public Property ObjectPlacement As IfcObjectPlacement
            Get
                Dim wr As Ifc2x3Base = Factory.GetWrapper(GetReferencedRow("ObjectPlacement"))
                ' A referenced row that wraps as some other type yields Nothing here rather than a
                ' cast error.
                If wr IsNot Nothing AndAlso TypeOf wr Is IfcObjectPlacement Then
                    Return wr
                End If
                Return Nothing
            End Get
            Set(value As IfcObjectPlacement)
                ' Nothing clears the reference.
                SetReferencedRow("ObjectPlacement", If(value Is Nothing, Nothing, value.Row))
            End Set
        End Property

        Public Property Representation As IfcProductRepresentation
            Get
                Dim wr As Ifc2x3Base = Factory.GetWrapper(GetReferencedRow("Representation"))
                If wr IsNot Nothing AndAlso TypeOf wr Is IfcProductRepresentation Then
                    Return wr
                End If
                Return Nothing
            End Get
            Set(value As IfcProductRepresentation)
                ' Nothing clears the reference.
                SetReferencedRow("Representation", If(value Is Nothing, Nothing, value.Row))
            End Set
        End Property


    End Class


End Namespace
