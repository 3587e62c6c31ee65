' Wraps footing elements and footing types held as rows of a data model and exposes each one's
' predefined type as a string column. Each class can wrap an existing row, or be created from a
' model. In that case the base is first built in its flag mode and then bound to the entity's own
' table, looked up by name. No values are held in these objects.
Imports Belritro.Simplebim.Developer.Core.DataCube

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Public Class IfcFooting
    Inherits IfcBuildingElement

#Region "Constructors"

    Public Sub New(row As DataModel.Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
        MyBase.New(True)
        Dim tb = model.Tables(IFC_FOOTING_TABLE_NAME)
        SetTable(tb, False)
    End Sub

#End Region

#Region "Properties"
Public Property PredefinedType As String
    Get
        Return GetStringValue(IFC_FOOTING_PREDEFINEDTYPE)
    End Get
    Set(value As String)
        ' The getter and setter must use the same column constant, or a written value would not be
        ' the one read back.
        SetStringValueIfChanged(IFC_FOOTING_PREDEFINEDTYPE, value)
    End Set
End Property
#End Region

End Class

Public Class IfcFootingType
    Inherits IfcBuildingElementType

#Region "Constructors"

    Public Sub New(row As DataModel.Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
        MyBase.New(True)
        Dim tb = model.Tables(IFC_FOOTINGTYPE_TABLE_NAME)
        SetTable(tb, False)
    End Sub

#End Region

#Region "Properties"
Public Property PredefinedType As String
    Get
        Return GetStringValue(IFC_FOOTINGTYPE_PREDEFINEDTYPE)
    End Get
    Set(value As String)
        SetStringValueIfChanged(IFC_FOOTINGTYPE_PREDEFINEDTYPE, value)
    End Set
End Property
#End Region

End Class
End Namespace
