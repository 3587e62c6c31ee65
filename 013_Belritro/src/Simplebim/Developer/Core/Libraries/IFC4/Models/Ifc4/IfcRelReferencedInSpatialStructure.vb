' Wraps a row that ties a list of products to one spatial element. The element list is rebuilt
' from GetReferencedRowList on each read, keeping only wrappers that are IfcProduct, and the
' setter writes a whole new row list. The structure reference resolves one row and checks its
' type. To change membership, read the list, edit it and assign it back.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Namespace  Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcRelReferencedInSpatialStructure
    Inherits IfcRelConnects


    Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    Sub New(ByVal model As Model)
        MyBase.New(True)
        ' The table is found by the constant for this relationship.
        Dim table As Table = model.Tables(IFCConstants.IFCRELREFERENCEDINSPATIALSTRUCTURE)
        SetTable(table, False)
    End Sub

    ''' <summary>
    ''' RelatedElements : SET [1:?] OF IfcProduct
    ''' </summary>
    Public Property RelatedElements() As List(Of IfcProduct)
        Get
            Dim objects As New List(Of IfcProduct)
            Dim list As List(Of Row) = GetReferencedRowList(IFCRELREFERENCEDINSPATIALSTRUCTURE.RELATEDELEMENTS)
            ' The guard lets an empty or absent row list fall through to an empty result list.
            If Not list Is Nothing AndAlso list.Count > 0 Then
                Dim wrapper As Ifc4Base
                For Each row As Row In list
                    wrapper = Factory.GetWrapper(row)
                    If Not wrapper Is Nothing Then
                        ' Rows that resolve to Nothing or to a non-product are left out, so the
                        ' result can be shorter than what is stored.
                        If TypeOf wrapper Is IfcProduct Then
                            objects.Add(wrapper)
                        End If
                    End If
                Next
            End If
            Return objects
        End Get
        Set(value As List(Of IfcProduct))
            ' The row list is built new, so the caller's list object is not stored by this code.
            Dim list As New List(Of Row)
            For Each item In value
                list.Add(item.Row)
            Next
            SetReferencedRowList(IFCRELREFERENCEDINSPATIALSTRUCTURE.RELATEDELEMENTS, list)
        End Set
    End Property

    ''' <summary>
    ''' RelatingStructure : IfcSpatialElement
    ''' </summary>
    Public Property RelatingStructure() As IfcSpatialElement
        Get
            Dim wrapper As Ifc4Base = Factory.GetWrapper(GetReferencedRow(IFCRELREFERENCEDINSPATIALSTRUCTURE.RELATINGSTRUCTURE))
            ' TypeOf also matches subclasses, so a wrapper of any type derived from
            ' IfcSpatialElement passes the check.
            If Not wrapper Is Nothing AndAlso TypeOf wrapper Is IfcSpatialElement Then
                Return DirectCast(wrapper, IfcSpatialElement)
            End If
            Return Nothing
        End Get
        Set(value As IfcSpatialElement)
            ' value must not be Nothing.
            SetReferencedRow(IFCRELREFERENCEDINSPATIALSTRUCTURE.RELATINGSTRUCTURE, value.Row)
        End Set
    End Property

End Class
End Namespace
