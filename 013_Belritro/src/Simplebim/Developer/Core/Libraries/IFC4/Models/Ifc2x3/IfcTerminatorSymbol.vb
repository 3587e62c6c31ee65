' Wraps an "Ifc2x3::IfcTerminatorSymbol" row and exposes its single reference to another row as a
' typed annotation curve occurrence. Reading goes from row to wrapper through Factory.getWrapper,
' and writing goes from wrapper back to row through the wrapper's Row property.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcTerminatorSymbol
    Inherits IfcAnnotationSymbolOccurrence


#Region "Constructors"

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Protected Sub New(dummy As Boolean)
        MyBase.New(dummy)
    End Sub

    Public Sub New(model As DataModel.Model)
        MyBase.New(True)
        Const NAME As String = "Ifc2x3::IfcTerminatorSymbol"
        Dim tv As DataModel.Table = model.Tables(NAME)
        SetTable(tv, False)
    End Sub

#End Region 'Constructors


#Region "Values"

    ''' <inheritdoc cref="IfcTerminatorSymbol"/>
    Public Property AnnotatedCurve As IfcAnnotationCurveOccurrence
        Get
            ' If the factory's wrapper is not an IfcAnnotationCurveOccurrence, TryCast returns
            ' Nothing instead of throwing.
            Return TryCast(Factory.getWrapper(GetReferencedRow("Attr1291814")), IfcAnnotationCurveOccurrence)
        End Get
        Set
            SetReferencedRow("Attr1291814", Value.Row)
        End Set
    End Property

#End Region 'Values

End Class
End Namespace
