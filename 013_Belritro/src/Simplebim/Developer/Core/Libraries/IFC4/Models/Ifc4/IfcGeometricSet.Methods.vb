' Wraps geometric sets as data model rows and exposes their members as a list of wrapped objects.
' Reading resolves each referenced row through Factory.GetWrapper. Writing collects each wrapper's
' Row and stores the whole list in one call.
Imports Belritro.Simplebim.Developer.Core.DataCube

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Public Class IfcGeometricSet
    Inherits IfcGeometricRepresentationItem

#Region "Constructors"

    Public Sub New(row As DataModel.Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' This protected constructor lets IfcGeometricCurveSet bind its own table instead of this one.
    ''' </summary>
    Protected Sub New(dummy As Boolean)
        MyBase.New(dummy)
    End Sub

    Public Sub New(model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
        MyBase.New(True)
        Dim tb = model.Tables(IFC_GEOMETRICSET_TABLE_NAME)
        SetTable(tb, False)
    End Sub

#End Region

#Region "Properties"
        '''<summary>
''' Set of Points, Curves or both up to the capacity of Surfaces, Solids, etc.
'''</summary>
Public Property Elements As List(Of Ifc4Base)
    Get
        ' A fresh list is built on every read, so adding to or removing from the returned list
        ' does not change the model; assign the property instead. When there are no rows, the
        ' result is an empty list, not Nothing.
        Dim result As New List(Of Ifc4Base)
        Dim rows As List(Of DataModel.Row) = GetReferencedRowList(IFC_GEOMETRICSET_ELEMENTS)
        If rows IsNot Nothing AndAlso rows.Count > 0 Then
            For Each referencedRow As DataModel.Row In rows
                Dim element = Factory.GetWrapper(referencedRow)
                ' Wrappers that are Nothing or not Ifc4Base are dropped, so the result can be
                ' shorter than the stored row list.
                If element IsNot Nothing AndAlso TypeOf element Is Ifc4Base Then 
                    result.Add(element)
                End If
                
            Next

        End If

        Return result
    End Get
    Set(value As List(Of Ifc4Base))
        ' Row order follows the given list. For example, [a, b] stores [a.Row, b.Row]. The value
        ' must not be Nothing, since the loop enumerates it.
        Dim rows As New List(Of DataModel.Row)
        For Each el In value
            rows.Add(el.Row)
        Next
        SetReferencedRowList(IFC_GEOMETRICSET_ELEMENTS, rows)
    End Set
End Property
#End Region

End Class
End Namespace
