' Wraps a motor connection type row on top of IfcEnergyConversionDeviceType and adds a predefined
' type as a String column. The model constructor binds a new instance to its own table through the
' Boolean overload.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    Public Class IfcMotorConnectionType : Inherits IfcEnergyConversionDeviceType

        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table = model.Tables(ProtectedStrings.Get(949006))
            SetTable(table, False)
        End Sub

        Public Property PredefinedType As String
            Get
                Return GetStringValue(ProtectedStrings.Get(949068))
            End Get
            Set(value As String)
                SetStringValueIfChanged(ProtectedStrings.Get(949068), value)
            End Set
        End Property

    End Class
End Namespace
