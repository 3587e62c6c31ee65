' Wraps a duct segment row and maps its PredefinedType to one string column. A new instance can
' start from an existing row or from a model, where the segment table is looked up first.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcDuctSegment
    Inherits IfcFlowSegment

#Region "CONSTRUCTORS"
    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub
    ''' <summary>
    ''' The table is attached only after MyBase.New(True) returns, so base construction runs without
    ''' it.
    ''' </summary>
    Public Sub New(ByVal model As Model)
        MyBase.New(True)
        Dim t = model.Tables(TABLE_IFCDUCTSEGMENT)
        SetTable(t, False)
    End Sub
#End Region

#Region "PROPERTIES"
    Public Property PredefinedType As String
        Get
            Return GetStringValue(COL_IFCDUCTSEGMENT_PREDEFINEDTYPE)
        End Get
        Set(ByVal value As String)
            ' The setter targets the same column constant that the getter reads, so a value
            ' written here comes back through Get.
            SetStringValueIfChanged(COL_IFCDUCTSEGMENT_PREDEFINEDTYPE, value)
        End Set
    End Property
#End Region
End Class
End Namespace
