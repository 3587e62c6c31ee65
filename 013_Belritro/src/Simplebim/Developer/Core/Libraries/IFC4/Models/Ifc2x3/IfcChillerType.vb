' Wrapper for chiller types that adds a PredefinedType string to the energy conversion device type
' base.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcChillerType
    Inherits IfcEnergyConversionDeviceType

    Public Sub New(ByVal row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    Public Sub New(ByVal model As DataCube.DataModel.Model)
        MyBase.New(True)
        Dim tbl = model.Tables("IfcChillerType")
        Me.SetTable(tbl, False)
    End Sub

    Public Property PredefinedType() As String
        Get
            ' The value is a plain string, and nothing here checks it against a fixed set of
            ' values.
            Return Me.GetStringValue("PredefinedType")
        End Get
        Set(ByVal Value As String)
            Me.SetStringValueIfChanged("PredefinedType", Value)
        End Set
    End Property

End Class
End Namespace
