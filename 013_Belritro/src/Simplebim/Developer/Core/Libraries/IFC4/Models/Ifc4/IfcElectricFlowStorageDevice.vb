' Exposes an electric flow storage device row with one PredefinedType string column. Instances
' come either from an existing row or from a model's storage device table.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcElectricFlowStorageDevice
    Inherits IfcFlowStorageDevice

#Region "CONSTRUCTORS"
    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub
    ''' <summary>
    ''' MyBase.New(True) runs before the table fetched from model.Tables is given to SetTable,
    ''' mirroring the other entity wrappers.
    ''' </summary>
    Public Sub New(ByVal model As Model)
        MyBase.New(True)
        Dim t = model.Tables(TABLE_IFCELECTRICFLOWSTORAGEDEVICE)
        SetTable(t, False)
    End Sub
#End Region

#Region "PROPERTIES"
    Public Property PredefinedType As String
        Get
            Return GetStringValue(COL_IFCELECTRICFLOWSTORAGEDEVICE_PREDEFINEDTYPE)
        End Get
        Set(ByVal value As String)
            ' Writes to the same column Get reads, via SetStringValueIfChanged.
            SetStringValueIfChanged(COL_IFCELECTRICFLOWSTORAGEDEVICE_PREDEFINEDTYPE, value)
        End Set
    End Property
#End Region

End Class
End Namespace
