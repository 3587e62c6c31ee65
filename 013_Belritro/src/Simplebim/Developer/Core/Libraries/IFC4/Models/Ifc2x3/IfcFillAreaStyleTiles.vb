' Wraps a fill tiles row with three columns: TilingPattern, a single reference to an
' IfcOneDirectionRepeatFactor; Tiles, a list of references to Ifc2x3Base rows; and TilingScale, a
' nullable double. References go through Factory to become wrappers on read and are stored as rows
' on write.
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Math

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    Public Class IfcFillAreaStyleTiles
        Inherits IfcGeometricRepresentationItem

        Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Sub New(model As Model)
            MyBase.New(True)
            Dim t = model.Tables(Tables.IfcFillAreaStyleTiles)
            Call SetTable(t, False)
        End Sub

        Property TilingPattern As IfcOneDirectionRepeatFactor
            Get
                ' Yields Nothing when Factory gives no wrapper, or gives one that is not an
                ' IfcOneDirectionRepeatFactor.
                Dim oWrapper = Factory.GetWrapper(GetReferencedRow(Fields.TilingPattern))
                If oWrapper IsNot Nothing AndAlso TypeOf oWrapper Is IfcOneDirectionRepeatFactor Then
                    Return CType(oWrapper, IfcOneDirectionRepeatFactor)
                End If
                Return Nothing
            End Get
            Set(ByVal Value As IfcOneDirectionRepeatFactor)
                SetReferencedRow(Fields.TilingPattern, Value.Row)
            End Set
        End Property

        Property Tiles As List(Of Ifc2x3Base)
            Get
                Dim l As New List(Of Ifc2x3Base)
                ' Returns a new list each time and drops rows that lack an Ifc2x3Base wrapper, so
                ' three stored rows with one unresolvable row give two items. Changes to the
                ' result take effect only when it is assigned back.
                Dim rows = GetReferencedRowList(Fields.Tiles)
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
                ' value and each of its items must be non-Nothing; row order follows value.
                Dim rows As New List(Of Row)
                For Each w As Ifc2x3Base In value
                    rows.Add(w.Row)
                Next
                SetReferencedRowList(Fields.Tiles, rows)
            End Set
        End Property

        Property TilingScale As Double?
            Get
                Return GetDoubleValue(Fields.TilingScale)
            End Get
            Set(ByVal Value As Double?)
                SetDoubleValueIfChanged(Fields.TilingScale, Value)
            End Set
        End Property

    End Class
End Namespace
