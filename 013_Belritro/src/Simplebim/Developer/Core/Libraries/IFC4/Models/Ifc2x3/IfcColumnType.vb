' Wraps a row as a column type, adding PredefinedType to the inherited building-element-type
' attributes. The model constructor runs the base's Boolean constructor and then attaches the
' wrapper to table 48.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcColumnType
Inherits IfcBuildingElementType

#Region "Entities"
#Region "ENTITY DEFINITIONS"
    '# IFCCOLUMNTYPE: SUBTYPE OF (IFCBUILDINGELEMENTTYPE);
#End Region
#Region "ATTRIBUTE DEFINITIONS"
    '# PredefinedType       : IfcColumnTypeEnum
#End Region
#End Region

#Region "Constructors for Creating"
    Public Sub New(row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As DataCube.DataModel.Model)
        MyBase.New(True)
        Dim table = model.Tables(48)
        SetTable(table, False)
    End Sub
#End Region

#Region "Row attributes"

    ''' <summary>
    ''' The predefined type is stored as plain text in attribute 168, not as an enumeration, so any
    ''' string is accepted and returned unchanged.
    ''' </summary>
    Public Property PredefinedType As String
        Get
            Return GetStringValue(168)
        End Get
        Set(value As String)
            SetStringValueIfChanged(168, value)
        End Set
    End Property

#End Region
End Class
End Namespace
