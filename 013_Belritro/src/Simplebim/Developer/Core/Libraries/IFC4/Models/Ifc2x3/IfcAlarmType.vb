' Wraps a row of the IFC2x3 alarm type table. It adds a predefined type column, kept as a string,
' to the members of IfcDistributionControlElementType.
Option Explicit On
Imports Belritro.Simplebim.Developer.Core.DataCube

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcAlarmType
    Inherits IfcDistributionControlElementType

    Public Sub New(row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As DataCube.DataModel.Model)
        ' The dummy base call keeps base constructors from choosing a table, so the alarm type
        ' table below is the one bound.
        MyBase.New(True) 'Dummy to prevent recursion
        Dim table = model.Tables(Ifc2x3PrivateConstants.CTableAlarmType)
        SetTable(table, False)
    End Sub

#Region "Datacube wrapped properties"

    ''' <summary>
    ''' Stored and returned as text, not as an enumeration.
    ''' </summary>
    Public Property PredefinedType As String
        Get
            Return GetStringValue(Ifc2x3PrivateConstants.CColumnPredefinedType)
        End Get
        Set(value As String)
            SetStringValueIfChanged(Ifc2x3PrivateConstants.CColumnPredefinedType, value)
        End Set
    End Property

#End Region


End Class
End Namespace
