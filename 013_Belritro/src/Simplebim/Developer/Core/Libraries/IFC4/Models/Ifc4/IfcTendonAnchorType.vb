' Follows the same pattern for the tendon-anchor type table: it wraps an existing row or binds a
' fresh wrapper to the model's table. Its single PredefinedType property reads and writes one
' string column in that row.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Public Class IfcTendonAnchorType
        Inherits IfcReinforcingElementType

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)
            Dim table = model.Tables(IfcTableD.TENDONANCHORTYPE)
            SetTable(table, False)
        End Sub

        Public Property [PredefinedType] As String
        Get
            Return GetStringValue(IfcTableD.TENDONANCHORTYPE_PREDEFINED_TYPE)
        End Get
        Set(value As String)
            SetStringValueIfChanged(IfcTableD.TENDONANCHORTYPE_PREDEFINED_TYPE, value)
        End Set
        End Property
    End Class
End Namespace
