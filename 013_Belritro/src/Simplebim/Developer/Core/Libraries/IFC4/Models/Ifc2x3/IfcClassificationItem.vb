' Wrapper for a single classification item. It links to its notation facet and to the
' IfcClassification it belongs to, and holds a Title string.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcClassificationItem
    Inherits Ifc2x3Base

    Public Sub New(ByVal row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    Public Sub New(ByVal model As DataCube.DataModel.Model)
        MyBase.New()
        Dim tbl = model.Tables("IfcClassificationItem")
        Me.SetTable(tbl, False)
    End Sub

    Public Property Notation() As IfcClassificationNotationFacet
        Get
            Return TryCast(Factory.GetWrapper(Me.GetReferencedRow("Notation")), IfcClassificationNotationFacet)
        End Get
        Set(ByVal Value As IfcClassificationNotationFacet)
            ' Setting a reference stores the wrapper's Row, so the value must not be Nothing.
            Me.SetReferencedRow("Notation", Value.Row)
        End Set
    End Property

    Public Property ItemOf() As IfcClassification
        Get
            ' The result is Nothing when the referenced row does not wrap as an IfcClassification.
            Return TryCast(Factory.GetWrapper(Me.GetReferencedRow("ItemOf")), IfcClassification)
        End Get
        Set(ByVal Value As IfcClassification)
            Me.SetReferencedRow("ItemOf", Value.Row)
        End Set
    End Property

    Public Property Title() As String
        Get
            Return Me.GetStringValue("Title")
        End Get
        Set(ByVal Value As String)
            Me.SetStringValueIfChanged("Title", Value)
        End Set
    End Property

End Class
End Namespace
