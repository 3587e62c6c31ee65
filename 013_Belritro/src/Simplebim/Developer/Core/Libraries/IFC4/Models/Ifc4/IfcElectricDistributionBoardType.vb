' Wraps an electric distribution board type row. Its PredefinedType goes through GetStringValue
' and SetStringValueIfChanged on one shared column.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcElectricDistributionBoardType
    Inherits IfcFlowControllerType

#Region "CONSTRUCTORS"
    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub
    ''' <summary>
    ''' Unlike the row constructor, this one looks up TABLE_IFCELECTRICDISTRIBUTIONBOARDTYPE in the
    ''' model and attaches it after base construction.
    ''' </summary>
    Public Sub New(ByVal model As Model)
        MyBase.New(True)
        Dim t = model.Tables(TABLE_IFCELECTRICDISTRIBUTIONBOARDTYPE)
        SetTable(t, False)
    End Sub
#End Region

#Region "PROPERTIES"
    Public Property PredefinedType As String
        Get
            Return GetStringValue(COL_IFCELECTRICDISTRIBUTIONBOARDTYPE_PREDEFINEDTYPE)
        End Get
        Set(value As String)
            ' Same column as the getter above, so reads return what was last written here.
            SetStringValueIfChanged(COL_IFCELECTRICDISTRIBUTIONBOARDTYPE_PREDEFINEDTYPE, value)
        End Set
    End Property
#End Region
End Class
End Namespace
