' Wraps a table column: three string columns, an untyped unit reference and a typed reference
' path. The Unit getter returns whatever wrapper Factory produces, with no type filter.
' ReferencePath keeps only IfcReference wrappers and otherwise returns Nothing.
Imports System
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Reader

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Public Class IfcTableColumn
        Inherits Ifc4Base

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            ' Like IfcTable, uses the parameterless base constructor before binding to the column
            ' table.
            MyBase.New()


            Dim TheTable = model.Tables("_483302")
            SetTable(TheTable, False)
        End Sub

        Public Property Identifier As String
            Get
                Return GetStringValue("_40736")
            End Get
            Set(ByVal value As String)
                SetStringValueIfChanged("_40736", value)
            End Set
        End Property


        Public Property Name As String
            Get
                Return GetStringValue("_58768")
            End Get
            Set(ByVal value As String)
                SetStringValueIfChanged("_58768", value)
            End Set
        End Property


        Public Property Description As String
            Get
                Return GetStringValue("_21718")
            End Get
            Set(ByVal value As String)
                SetStringValueIfChanged("_21718", value)
            End Set
        End Property


        Public Property Unit As Ifc4Base
            Get
                ' There is no type check here, so callers receive an Ifc4Base of any kind and must
                ' test its type themselves.
                Return Factory.GetWrapper(GetReferencedRow("_126410"))

            End Get
            Set(ByVal value As Ifc4Base)
                ' Any Ifc4Base is accepted, but its Row is read directly, so value must not be
                ' Nothing.
                SetReferencedRow("_126410", value.Row)

            End Set
        End Property


        Public Property ReferencePath As IfcReference
            Get
                Dim TheRow = GetReferencedRow("_94700")
                Dim Entity As Ifc4Base = Factory.GetWrapper(TheRow)
                ' A referenced row whose wrapper is of another type also reads as Nothing, so
                ' Nothing alone does not show that the reference is empty.
                If Entity IsNot Nothing AndAlso TypeOf Entity Is IfcReference Then
                    Return DirectCast(Entity, IfcReference)
                Else
                    Return Nothing
                End If

            End Get
            Set(ByVal value As IfcReference)
                SetReferencedRow("_94700", value.Row)

            End Set
        End Property

    End Class

End Namespace
