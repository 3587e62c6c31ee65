' Wraps a row that links one material to a list of classification entries, both held as row
' references. Unlike the material classes, it derives directly from Ifc4Base, and its model
' constructor calls the parameterless base constructor before attaching the
' IfcMaterialClassificationRelationships table. The list getter builds a new List from the stored
' references on each call. Changes made to a returned list are therefore not written back until
' the list is assigned to the property again.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public Class IfcMaterialClassificationRelationship
        Inherits Ifc4Base

#Region " Constructors "
        Public Sub New(ByVal row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
            MyBase.New()
            Me.SetTable(model.Tables("IfcMaterialClassificationRelationships"), False)
        End Sub
#End Region


#Region " Attributes "
        Public Property MaterialClassifications() As System.Collections.Generic.List(Of Ifc4Base)
            Get
                Dim result As New System.Collections.Generic.List(Of Ifc4Base)
                Dim rowList As System.Collections.Generic.List(Of Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row) = Me.GetReferencedRowList("MaterialClassifications")
                Dim instance As Ifc4Base
                ' A missing or empty reference list yields an empty list, never Nothing. Rows for
                ' which the factory returns Nothing are skipped, so if three references are stored
                ' and one has no wrapper, two items come back, in stored order.
                If rowList IsNot Nothing AndAlso rowList.Count > 0 Then
                    For Each referencedRow As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row In rowList
                        instance = Factory.GetWrapper(referencedRow)
                        If instance IsNot Nothing AndAlso TypeOf instance Is Ifc4Base Then
                            result.Add(instance)
                        End If
                    Next
                End If
                Return result
            End Get
            Set(ByVal value As System.Collections.Generic.List(Of Ifc4Base))
                ' The rows are collected in the list's order and replace the stored references as
                ' a whole. A Nothing list or a Nothing item throws.
                Dim rowList As New System.Collections.Generic.List(Of Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
                For Each item As Ifc4Base In value
                    rowList.Add(item.Row)
                Next
                Me.SetReferencedRowList("MaterialClassifications", rowList)
            End Set
        End Property

        Public Property ClassifiedMaterial() As IfcMaterial
            Get
                Dim result As IfcMaterial
                ' Returns Nothing when no material is referenced or when the referenced row does
                ' not wrap to an IfcMaterial.
                Dim instance As Ifc4Base = Factory.GetWrapper(Me.GetReferencedRow("ClassifiedMaterial"))
                If instance IsNot Nothing AndAlso TypeOf instance Is IfcMaterial Then
                    result = CType(instance, IfcMaterial)
                Else
                    result = Nothing
                End If
                Return result
            End Get
            Set(ByVal value As IfcMaterial)
                Me.SetReferencedRow("ClassifiedMaterial", value.Row)
            End Set
        End Property

#End Region


    End Class
End Namespace
