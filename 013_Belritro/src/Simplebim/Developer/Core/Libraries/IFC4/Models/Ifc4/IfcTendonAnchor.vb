' Typed wrapper over a row of the tendon-anchor table that exposes only PredefinedType as a string
' column. Construction either wraps a given row or, through a Model, binds a new wrapper to that
' table after base construction.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Public Class IfcTendonAnchor
        Inherits IfcReinforcingElement

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)
            Dim table = model.Tables(IfcTableD.TENDONANCHOR)
            SetTable(table, False)
        End Sub

        Public Property [PredefinedType] As String
        Get
            Return GetStringValue(IfcTableD.TENDONANCHOR_PREDEFINED_TYPE)
        End Get
        Set(value As String)
            SetStringValueIfChanged(IfcTableD.TENDONANCHOR_PREDEFINED_TYPE, value)
        End Set
        End Property
    End Class
End Namespace
