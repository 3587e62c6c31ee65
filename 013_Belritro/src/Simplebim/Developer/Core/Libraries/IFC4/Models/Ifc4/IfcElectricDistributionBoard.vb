' Presents an electric distribution board row as an object with a PredefinedType string held in
' one column. It is built around an existing row or from the model's distribution board table.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcElectricDistributionBoard
    Inherits IfcFlowController

#Region "CONSTRUCTORS"
    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub
    ''' <summary>
    ''' Base construction happens before the distribution board table is looked up and passed to
    ''' SetTable.
    ''' </summary>
    Public Sub New(ByVal model As Model)
        MyBase.New(True)
        Dim t = model.Tables(TABLE_IFCELECTRICDISTRIBUTIONBOARD)
        SetTable(t, False)
    End Sub
#End Region

#Region "PROPERTIES"
    Public Property PredefinedType As String
        Get
            Return GetStringValue(COL_IFCELECTRICDISTRIBUTIONBOARD_PREDEFINEDTYPE)
        End Get
        Set(ByVal value As String)
            ' Stored via SetStringValueIfChanged into the column the getter reads.
            SetStringValueIfChanged(COL_IFCELECTRICDISTRIBUTIONBOARD_PREDEFINEDTYPE, value)
        End Set
    End Property
#End Region

End Class
End Namespace
