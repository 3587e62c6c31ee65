' Wraps a tile symbol row holding one reference, Symbol. It is resolved to an
' IfcAnnotationSymbolOccurrence through Factory when read, and stored as the given wrapper's Row
' when written.
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Math

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    Public Class IfcFillAreaStyleTileSymbolWithStyle
        Inherits IfcGeometricRepresentationItem

        Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Sub New(model As Model)
            MyBase.New(True)
            Dim t = model.Tables(Tables.IfcFillAreaStyleTileSymbolWithStyle)
            Call SetTable(t, False)
        End Sub

        Property Symbol As IfcAnnotationSymbolOccurrence
            Get
                ' A wrapper of another type, or no wrapper at all, reads as Nothing. A non-Nothing
                ' value is required when setting, because Value.Row is read.
                Dim oWrapper = Factory.GetWrapper(GetReferencedRow(Fields.Symbol))
                If oWrapper IsNot Nothing AndAlso TypeOf oWrapper Is IfcAnnotationSymbolOccurrence Then
                    Return CType(oWrapper, IfcAnnotationSymbolOccurrence)
                End If
                Return Nothing
            End Get
            Set(ByVal Value As IfcAnnotationSymbolOccurrence)
                SetReferencedRow(Fields.Symbol, Value.Row)
            End Set
        End Property

    End Class
End Namespace
