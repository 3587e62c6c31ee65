' Typed view of an electric appliance type row, with PredefinedType read and written on a single
' string column.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcElectricApplianceType
    Inherits IfcFlowTerminalType

#Region "CONSTRUCTORS"
    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub
    ''' <summary>
    ''' The model path runs MyBase.new(True) first, then hands the table keyed by
    ''' TABLE_IFCELECTRICAPPLIANCETYPE to SetTable.
    ''' </summary>
    Public Sub New(ByVal model As Model)
        MyBase.new(True)
        Dim t = model.Tables(TABLE_IFCELECTRICAPPLIANCETYPE)
        SetTable(t, False)
    End Sub
#End Region

#Region "PROPERTIES"
    Public Property PredefinedType As String
        Get
            Return GetStringValue(COL_IFCELECTRICAPPLIANCETYPE_PREDEFINEDTYPE)
        End Get
        Set(value As String)
            ' Uses the same column constant as the getter, so assigned values are read back
            ' unchanged in place.
            SetStringValueIfChanged(COL_IFCELECTRICAPPLIANCETYPE_PREDEFINEDTYPE, value)
        End Set
    End Property
#End Region
End Class
End Namespace
