' Exposes a row of the IfcCooledBeamType table as an object. The Row constructor adopts an
' existing row, and the Model constructor binds to the table found by name. PredefinedType reads
' and writes that column as a string.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcCooledBeamType
    Inherits IfcEnergyConversionDeviceType

    Public Sub New(ByVal row As Row)
        MyBase.New(row)

    End Sub

    Public Sub New(ByVal model As Model)
        MyBase.New(dummy:=True)

        Dim table As Table = model.Tables("IfcCooledBeamType")
        SetTable(table, False)
    End Sub

    Public Property PredefinedType As String
        Get
            Return GetStringValue("PredefinedType")
        End Get
        Set(value As String)
            SetStringValueIfChanged("PredefinedType", value)
        End Set
    End Property

End Class
End Namespace
