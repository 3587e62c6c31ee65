' Wraps an IfcPropertySingleValue row and exposes its Unit reference as whatever wrapper
' Factory.GetWrapper builds for the referenced row.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcPropertySingleValue
    Inherits IfcSimpleProperty

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As Model)
        MyBase.New(True)
        Dim table As Table = model.Tables("IfcPropertySingleValue")
        SetTable(table, False)
    End Sub
#Region "Unit"

    Public Property Unit() As Ifc4Base
        Get
            Return Factory.GetWrapper(GetReferencedRow("Unit"))
        End Get
        Set
            ' value must not be Nothing, because its Row is read directly.
            SetReferencedRow("Unit", value.Row)
        End Set
    End Property

#End Region

End Class

End Namespace
