' Wraps an IfcProtectiveDeviceType row, either an existing row or one tied to the model's table,
' and exposes its PredefinedType column as a string.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcProtectiveDeviceType
    Inherits IfcFlowControllerType

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As Model)
        MyBase.New(True)
        ' The table is found by this exact name in model.Tables.
        Dim table As Table = model.Tables("IfcProtectiveDeviceType")
        SetTable(table, False)
    End Sub
#Region "PredefinedType"

    Public Property PredefinedType() As String
        Get
            Return GetStringValue("PredefinedType")
        End Get
        Set
            SetStringValueIfChanged("PredefinedType", value)
        End Set
    End Property

#End Region

End Class

End Namespace
