' Wraps a row as a coil type, adding PredefinedType to the inherited device-type attributes. The
' model constructor runs the base's Boolean constructor and then attaches the wrapper to table 45.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcCoilType
Inherits IfcEnergyConversionDeviceType

#Region "Entities"
#Region "ENTITY DEFINITIONS"
    '# IFCCOILTYPE: SUBTYPE OF (IFCENERGYCONVERSIONDEVICETYPE);
#End Region
#Region "ATTRIBUTE DEFINITIONS"
    '# PredefinedType       : IfcCoilTypeEnum
#End Region
#End Region

#Region "Constructors for Creating"
    Public Sub New(row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As DataCube.DataModel.Model)
        MyBase.New(True)
        Dim table = model.Tables(45)
        SetTable(table, False)
    End Sub
#End Region

#Region "Row attributes"

    ''' <summary>
    ''' The predefined type is kept as plain text in attribute 167 rather than as an enumeration, so
    ''' this property neither checks nor converts the value.
    ''' </summary>
    Public Property PredefinedType As String
        Get
            Return GetStringValue(167)
        End Get
        Set(value As String)
            SetStringValueIfChanged(167, value)
        End Set
    End Property

#End Region
End Class
End Namespace
