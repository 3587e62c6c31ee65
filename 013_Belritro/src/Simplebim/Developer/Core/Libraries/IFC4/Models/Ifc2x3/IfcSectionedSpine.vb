' Wraps an IfcSectionedSpine row: one referenced composite curve, plus two reference lists holding
' the profiles and their 3D placements. Each list getter resolves the stored rows to wrappers
' through Factory.GetWrapper and keeps only those of the expected type. Each list setter turns the
' wrappers back into rows and replaces the stored list whole. The two lists are read and written
' separately, and the code here does not tie their lengths together.
Imports Belritro.Simplebim.Developer.Core.DataCube.TypeEx
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    Public Class IfcSectionedSpine
        Inherits IfcGeometricRepresentationItem

#Region "Constructors"


        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub


        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables(Symbol2x3.ifcSectionedSpine)
            SetTable(table, False)
        End Sub

#End Region

#Region "Properties"

        Public Property SpineCurve As IfcCompositeCurve
            Get
                Return TryCast(Factory.GetWrapper(GetReferencedRow(Symbol2x3.ifcSectionedSpine_SpineCurve)), IfcCompositeCurve)
            End Get

            Set(value As IfcCompositeCurve)
                ' Passing Nothing throws a NullReferenceException, since value.Row is read before
                ' the call.
                SetReferencedRow(Symbol2x3.ifcSectionedSpine_SpineCurve, value.Row)
            End Set
        End Property

        Public Property CrossSections As List(Of IfcProfileDef)
            Get
                ' A fresh list is built on every read. Adding to it or removing from it does not
                ' change the stored references; assign the property to write them back.
                Dim result As New List(Of IfcProfileDef)
                Dim rowList As List(Of Row) = GetReferencedRowList(Symbol2x3.ifcSectionedSpine_CrossSections)
                ' A missing or empty row list yields an empty result, never Nothing.
                If rowList IsNot Nothing AndAlso rowList.Count > 0 Then
                    For Each m As Row In rowList
                        Dim wrapper As Ifc2x3Base = Factory.GetWrapper(m)
                        ' Rows whose wrapper is not an IfcProfileDef are skipped. For example,
                        ' stored rows [a, b, c], where b wraps another type, return [a, c] in
                        ' stored order.
                        Dim wrapped As IfcProfileDef = TryCast(wrapper, IfcProfileDef)
                        If wrapped IsNot Nothing Then
                            result.Add(wrapped)
                        End If
                    Next
                End If
                Return result
            End Get
            Set(value As List(Of IfcProfileDef))
                Dim rowList As New List(Of Row)
                ' Order is kept. A Nothing list or a Nothing element throws, and an empty list
                ' passes an empty row list on.
                For Each wrapped As IfcProfileDef In value
                    rowList.Add(wrapped.Row)
                Next
                SetReferencedRowList(Symbol2x3.ifcSectionedSpine_CrossSections, rowList)
            End Set
        End Property

        Public Property CrossSectionPositions As List(Of IfcAxis2Placement3D)
            Get
                Dim result As New List(Of IfcAxis2Placement3D)
                Dim rowList As List(Of Row) = GetReferencedRowList(Symbol2x3.ifcSectionedSpine_CrossSectionPositions)
                ' Filtering works as in CrossSections: a missing or empty list gives an empty
                ' result, and wrappers that are not IfcAxis2Placement3D are dropped.
                If rowList IsNot Nothing AndAlso rowList.Count > 0 Then
                    For Each m As Row In rowList
                        Dim wrapper As Ifc2x3Base = Factory.GetWrapper(m)
                        Dim wrapped As IfcAxis2Placement3D = TryCast(wrapper, IfcAxis2Placement3D)
                        If wrapped IsNot Nothing Then
                            result.Add(wrapped)
                        End If
                    Next
                End If
                Return result
            End Get
            Set(value As List(Of IfcAxis2Placement3D))
                Dim rowList As New List(Of Row)
                For Each wrapped As IfcAxis2Placement3D In value
                    rowList.Add(wrapped.Row)
                Next
                SetReferencedRowList(Symbol2x3.ifcSectionedSpine_CrossSectionPositions, rowList)
            End Set
        End Property


#End Region

    End Class

End Namespace
