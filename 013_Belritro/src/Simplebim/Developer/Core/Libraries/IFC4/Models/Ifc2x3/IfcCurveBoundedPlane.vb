' Wraps an IfcCurveBoundedPlane row and gives typed access to its basis plane, its outer boundary
' curve and its list of inner boundary curves. Single references go through the shared Factory and
' are filtered by type. The inner-boundary list is rebuilt from the stored row list on each read
' and replaced as a whole on each write.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    Public Class IfcCurveBoundedPlane
        Inherits IfcBoundedSurface

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables(Tables.IfcCurveBoundedPlane)
            Me.SetTable(table, False)
        End Sub

        Public Property BasisSurface As IfcPlane
            Get
                Dim re As IfcPlane
                Dim w As Ifc2x3Base = Me.Factory.GetWrapper(Me.GetReferencedRow(Columns.IfcCurveBoundedPlane_BasisSurface))
                If w IsNot Nothing AndAlso TypeOf w Is IfcPlane Then
                    re = DirectCast(w, IfcPlane)
                Else
                    re = Nothing
                End If
                Return re
            End Get
            Set(value As IfcPlane)
                Me.SetReferencedRow(Columns.IfcCurveBoundedPlane_BasisSurface, value.Row)
            End Set
        End Property

        Public Property OuterBoundary As IfcCurve
            Get
                Dim re As IfcCurve
                Dim w As Ifc2x3Base = Me.Factory.GetWrapper(Me.GetReferencedRow(Columns.IfcCurveBoundedPlane_OuterBoundary))
                ' TypeOf also matches subclasses, so any wrapper derived from IfcCurve is accepted
                ' as the outer boundary.
                If w IsNot Nothing AndAlso TypeOf w Is IfcCurve Then
                    re = DirectCast(w, IfcCurve)
                Else
                    re = Nothing
                End If
                Return re
            End Get
            Set(value As IfcCurve)
                Me.SetReferencedRow(Columns.IfcCurveBoundedPlane_OuterBoundary, value.Row)
            End Set
        End Property


        Public Property InnerBoundaries As List(Of IfcCurve)
            Get
                ' A fresh list is built on every read, so adding to or removing from the returned
                ' list changes nothing stored. To change the boundaries, assign a list through the
                ' setter.
                Dim re As List(Of IfcCurve) = New List(Of IfcCurve)
                Dim l As List(Of Row) = Me.GetReferencedRowList(Columns.IfcCurveBoundedPlane_InnerBoundaries)
                If l IsNot Nothing AndAlso l.Count > 0 Then
                    For Each r As Row In l
                        Dim w As Ifc2x3Base = Me.Factory.GetWrapper(r)
                        ' Rows whose wrapper is not an IfcCurve are skipped. For example, with
                        ' three stored rows of which one wraps a non-curve, the result has two
                        ' entries.
                        If w IsNot Nothing AndAlso TypeOf w Is IfcCurve Then
                            re.Add(DirectCast(w, IfcCurve))
                        End If
                    Next
                End If
                Return re
            End Get
            Set(value As List(Of IfcCurve))
                ' Row order follows the order of value. A Nothing list or a Nothing element raises
                ' a NullReferenceException before SetReferencedRowList runs.
                Dim l As New List(Of Row)
                For Each d As IfcCurve In value
                    l.Add(d.Row)
                Next
                Me.SetReferencedRowList(Columns.IfcCurveBoundedPlane_InnerBoundaries, l)
            End Set
        End Property

    End Class

End Namespace
