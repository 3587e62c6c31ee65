' Wraps geographic elements and their types as data model rows and exposes each one's predefined
' type as a string column. Both classes follow the same pattern: wrap an existing row, or
' construct from a model and bind to the entity's own table.
Imports Belritro.Simplebim.Developer.Core.DataCube

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Public Class IfcGeographicElement
    Inherits IfcElement

#Region "Constructors"

    Public Sub New(row As DataModel.Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
        ' The base is built with the flag first, and the table is bound only afterwards by
        ' SetTable.
        MyBase.New(True)
        Dim tb = model.Tables(IFC_GEOGRAPHICELEMENT_TABLE_NAME)
        SetTable(tb, False)
    End Sub

#End Region

#Region "Properties"
Public Property PredefinedType As String
    Get
        Return GetStringValue(IFC_GEOGRAPHICELEMENT_PREDEFINEDTYPE)
    End Get
    Set(value As String)
        SetStringValueIfChanged(IFC_GEOGRAPHICELEMENT_PREDEFINEDTYPE, value)
    End Set
End Property
#End Region

End Class

Public Class IfcGeographicElementType
    Inherits IfcElementType

#Region "Constructors"

    Public Sub New(row As DataModel.Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
        MyBase.New(True)
        Dim tb = model.Tables(IFC_GEOGRAPHICELEMENTTYPE_TABLE_NAME)
        SetTable(tb, False)
    End Sub

#End Region

#Region "Properties"
Public Property PredefinedType As String
    Get
        Return GetStringValue(IFC_GEOGRAPHICELEMENTTYPE_PREDEFINEDTYPE)
    End Get
    Set(value As String)
        SetStringValueIfChanged(IFC_GEOGRAPHICELEMENTTYPE_PREDEFINEDTYPE, value)
    End Set
End Property
#End Region

End Class
End Namespace
