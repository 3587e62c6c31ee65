' Wraps a switching device type row in the same way as IfcSwitchingDevice, but against its own
' table and column keys; PredefinedType is a plain string property.
Imports System
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Reader

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Public Class IfcSwitchingDeviceType
        Inherits IfcFlowControllerType

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)

            ' Each class uses its own table key, so a constructor copied into a new class needs a
            ' new key or its instances bind to the wrong table.
            Dim TheTable = model.Tables("_495874")
            SetTable(TheTable, False)
        End Sub

        Public Property PredefinedType As String
            Get
                Return GetStringValue("_87028")
            End Get
            Set(ByVal value As String)
                SetStringValueIfChanged("_87028", value)
            End Set
        End Property


    End Class

End Namespace
