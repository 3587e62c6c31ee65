' Wraps a row of the IFC2x3 actor role table with three string columns: the role, a user-defined
' role and a description. It derives straight from Ifc2x3Base, so its model constructor needs no
' dummy base call.
Option Explicit On
Imports Belritro.Simplebim.Developer.Core.DataCube

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcActorRole
    Inherits Ifc2x3Base

    Public Sub New(row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' The parameterless Ifc2x3Base constructor runs here implicitly, the same one the dummy chain
    ''' of IfcAddress ends in, before SetTable picks the actor role table.
    ''' </summary>
    Public Sub New(model As DataCube.DataModel.Model)
        Dim table = model.Tables(Ifc2x3PrivateConstants.CTableActorRole)
        SetTable(table, False)
    End Sub

#Region "Datacube wrapped properties"

    Public Property Role As String
        Get
            Return GetStringValue(Ifc2x3PrivateConstants.CColumnRole)
        End Get
        Set(value As String)
            SetStringValueIfChanged(Ifc2x3PrivateConstants.CColumnRole, value)
        End Set
    End Property

    ''' <summary>
    ''' Read and written apart from Role; nothing in this class keeps the two columns consistent.
    ''' </summary>
    Public Property UserDefinedRole As String
        Get
            Return GetStringValue(Ifc2x3PrivateConstants.CColumnUserDefinedRole)
        End Get
        Set(value As String)
            SetStringValueIfChanged(Ifc2x3PrivateConstants.CColumnUserDefinedRole, value)
        End Set
    End Property

    ''' <summary>
    ''' Held in its own column, apart from the two role values above.
    ''' </summary>
    Public Property Description As String
        Get
            Return GetStringValue(Ifc2x3PrivateConstants.CColumnDescription)
        End Get
        Set(value As String)
            SetStringValueIfChanged(Ifc2x3PrivateConstants.CColumnDescription, value)
        End Set
    End Property

#End Region


End Class
End Namespace
