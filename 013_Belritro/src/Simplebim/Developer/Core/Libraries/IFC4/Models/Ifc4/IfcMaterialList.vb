' Wraps a row of a model's IfcMaterialList table and exposes its Materials reference column as a
' list of IfcMaterial wrappers. Rows become wrappers through Factory on read, and wrappers give
' back their rows on write.
Imports System.Collections.Generic
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Exceptions
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
''' <summary>
''' Template generated class to wrap a DataModel.Row object with IFC4 concepts
''' </summary>
Public Class IfcMaterialList
    Inherits Ifc4Base

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As Model)
        ' With no explicit MyBase call, Ifc4Base's parameterless constructor runs first; then the
        ' wrapper is bound to the model's IfcMaterialList table.
        Dim tdef As Table = model.Tables!IfcMaterialList
        SetTable(tdef, False)
    End Sub

    ''' <summary>
    ''' Map property to table IfcMaterialList, Materials
    ''' </summary>
    Public Property Materials As List(Of IfcMaterial)
        Get
            Dim list As New List(Of IfcMaterial)()
            Dim rowl = GetReferencedRowList("Materials")
            If rowl IsNot Nothing AndAlso rowl.Count > 0 Then
                For Each r In rowl
                    Dim w1 = Factory.GetWrapper(r)
                    ' Rows that do not wrap to IfcMaterial are skipped. The list is new on each
                    ' read, so edits reach the model only when it is assigned back.
                    If w1 IsNot Nothing AndAlso TypeOf (w1) Is IfcMaterial Then list.Add(CType(w1, IfcMaterial))
                Next
            End If
            Return list
        End Get
        Set(value As List(Of IfcMaterial))
            Dim rows As New List(Of Row)()
            For Each r In value
                rows.Add(r.Row)
            Next
            SetReferencedRowList("Materials", rows)
        End Set
    End Property

End Class
End Namespace
