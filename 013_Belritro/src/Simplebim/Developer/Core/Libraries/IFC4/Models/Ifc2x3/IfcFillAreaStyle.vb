' Wraps a fill area style row whose one added column, FillStyles, holds a list of references to
' other rows. Factory turns those rows into wrappers on read, and they are turned back into rows
' on write.
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Math

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    Public Class IfcFillAreaStyle
        Inherits IfcPresentationStyle

        Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Sub New(model As Model)
            MyBase.New(True)
            Dim t = model.Tables(Tables.IfcFillAreaStyle)
            Call SetTable(t, False)
        End Sub

        Property FillStyles() As List(Of Ifc2x3Base)
            Get
                ' Builds a fresh list on every read. A Nothing or empty reference list gives an
                ' empty list, and rows with no wrapper, or with a wrapper that is not Ifc2x3Base,
                ' are skipped, so the count can be lower than the stored one. Editing the returned
                ' list changes nothing until it is assigned back.
                Dim l As New List(Of Ifc2x3Base)
                Dim rows = GetReferencedRowList(Fields.FillStyles)
                If rows IsNot Nothing AndAlso rows.Count > 0 Then
                    For Each r In rows
                        Dim w = Factory.GetWrapper(r)
                        If w IsNot Nothing AndAlso TypeOf w Is Ifc2x3Base Then
                            l.Add(w)
                        End If
                    Next
                End If
                Return l
            End Get
            Set(value As List(Of Ifc2x3Base))
                ' value must not be Nothing, and neither may its items, since each item's Row is
                ' read; the rows keep the order of value.
                Dim rows As New List(Of Row)
                For Each w As Ifc2x3Base In value
                    rows.Add(w.Row)
                Next
                SetReferencedRowList(Fields.FillStyles, rows)
            End Set
        End Property

    End Class

End Namespace
