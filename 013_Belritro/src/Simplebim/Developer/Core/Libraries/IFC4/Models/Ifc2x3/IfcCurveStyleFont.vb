' Wraps an IfcCurveStyleFont row that holds a text name and an ordered list of pattern wrappers.
' The list is read through the shared Factory and written back as a list of rows.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    Public Class IfcCurveStyleFont
        Inherits Ifc2x3Base

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New()
            Dim table As Table = model.Tables(Tables.IfcCurveStyleFont)
            Me.SetTable(table, False)
        End Sub


        Public Property Name As String
            Get
                Return Me.GetStringValue(Columns.IfcCurveStyleFont_Name)
            End Get
            Set(value As String)
                Me.SetStringValueIfChanged(Columns.IfcCurveStyleFont_Name, value)
            End Set
        End Property

        Public Property PatternList As List(Of IfcCurveStyleFontPattern)
            Get
                ' A new list is returned on each read, so edits to it are not stored. Only entries
                ' whose wrapper is an IfcCurveStyleFontPattern are kept, which can make the result
                ' shorter than the stored row list.
                Dim re As List(Of IfcCurveStyleFontPattern) = New List(Of IfcCurveStyleFontPattern)
                Dim l As List(Of Row) = Me.GetReferencedRowList(Columns.IfcCurveStyleFont_PatternList)
                If l IsNot Nothing AndAlso l.Count > 0 Then
                    For Each r As Row In l
                        Dim w As Ifc2x3Base = Me.Factory.GetWrapper(r)
                        If w IsNot Nothing AndAlso TypeOf w Is IfcCurveStyleFontPattern Then
                            re.Add(DirectCast(w, IfcCurveStyleFontPattern))
                        End If
                    Next
                End If
                Return re

            End Get
            Set(value As List(Of IfcCurveStyleFontPattern))
                ' Each element of value contributes its Row, in order, and the whole stored list
                ' is replaced. Nothing for the list or for any element throws before anything is
                ' stored.
                Dim l As New List(Of Row)
                For Each d As IfcCurveStyleFontPattern In value
                    l.Add(d.Row)
                Next
                Me.SetReferencedRowList(Columns.IfcCurveStyleFont_PatternList, l)
            End Set
        End Property

    End Class


End Namespace
