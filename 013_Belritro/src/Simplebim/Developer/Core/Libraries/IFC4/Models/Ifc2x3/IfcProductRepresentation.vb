' Wraps a product representation row. Name and Description are string columns, and Representations
' is a list of references that Factory turns into IfcRepresentation wrappers. The public model
' constructor binds to the IfcProductRepresentation table, while the protected flag constructor
' leaves the table for subclasses to set.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3


    Public Class IfcProductRepresentation : Inherits Ifc2x3Base


        Public Sub New(row As DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub


        ''' <summary>
        ''' The Boolean is ignored and only the parameterless base constructor runs, so
        ''' IfcProductDefinitionShape can bind its own table without first being bound to this one.
        ''' </summary>
        Protected Sub New(dummy As Boolean)
            MyBase.New()
        End Sub


        Public Sub New(model As DataCube.DataModel.Model)
            MyBase.New()
            SetTable(model.Tables("IfcProductRepresentation"), False)
        End Sub


        'Attributes:
        '---------------------
        Public Property Name As String
            Get
                Return GetStringValue("Name")
            End Get
            Set(value As String)
                SetStringValueIfChanged("Name", value)
            End Set
        End Property

        Public Property Description As String
            Get
                Return GetStringValue("Description")
            End Get
            Set(value As String)
                SetStringValueIfChanged("Description", value)
            End Set
        End Property


        Public Property Representations As List(Of IfcRepresentation)
            Get
                ' Each read builds a fresh list, so adding to it changes nothing in the model
                ' until it is assigned back. A missing or empty reference list gives an empty
                ' list, and rows that do not wrap as IfcRepresentation are skipped.
                Dim list As New List(Of IfcRepresentation)
                Dim rows As List(Of DataCube.DataModel.Row) = GetReferencedRowList("Representations")
                If rows IsNot Nothing AndAlso rows.Count > 0 Then
                    For Each rr As DataCube.DataModel.Row In rows
                        Dim wr As Ifc2x3Base = Factory.GetWrapper(rr)
                        If wr IsNot Nothing AndAlso TypeOf wr Is IfcRepresentation Then
                            list.Add(wr)
                        End If
                    Next
                End If

                Return list
            End Get
            Set(value As List(Of IfcRepresentation))
                Dim rrows As New List(Of DataCube.DataModel.Row)
                ' value must not be Nothing, since For Each fails on it. An empty list stores no
                ' references, and the stored order follows the list order.
                For Each rr As IfcRepresentation In value
                    rrows.Add(rr.Row)
                Next
                SetReferencedRowList("Representations", rrows)
            End Set
        End Property


    End Class

End Namespace
