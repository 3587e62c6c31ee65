' Extends the text-literal wrapper with an extent reference and a box-alignment string. Its Model
' constructor binds the wrapper to the TEXTLITERALWITHEXTENT table, so the inherited Literal,
' Placement and Path properties then work against that table's row.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Public Class IfcTextLiteralWithExtent
        Inherits IfcTextLiteral

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)
            Dim table = model.Tables(IfcTableD.TEXTLITERALWITHEXTENT)
            SetTable(table, False)
        End Sub

        Public Property [Extent] As IfcPlanarExtent
        Get
            ' An extent reference whose wrapper is not an IfcPlanarExtent reads back as Nothing
            ' through TryCast.
            Return TryCast(Factory.GetWrapper(GetReferencedRow(IfcTableD.TEXTLITERALWITHEXTENT_EXTENT)), IfcPlanarExtent)
        End Get
        Set(value As IfcPlanarExtent)
            SetReferencedRow(IfcTableD.TEXTLITERALWITHEXTENT_EXTENT, value.Row)
        End Set
        End Property
        Public Property [BoxAlignment] As String
        Get
            Return GetStringValue(IfcTableD.TEXTLITERALWITHEXTENT_BOX_ALIGNMENT)
        End Get
        Set(value As String)
            SetStringValueIfChanged(IfcTableD.TEXTLITERALWITHEXTENT_BOX_ALIGNMENT, value)
        End Set
        End Property
    End Class
End Namespace
