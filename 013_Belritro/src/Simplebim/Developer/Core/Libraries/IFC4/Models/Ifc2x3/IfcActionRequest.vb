' Wraps a row of the IFC2x3 action request table. It adds the request ID column, read and written
' as a string, to the IfcControl members, and every access goes through the row the wrapper holds.
Option Explicit On
Imports Belritro.Simplebim.Developer.Core.DataCube

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcActionRequest
    Inherits IfcControl

    Public Sub New(row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As DataCube.DataModel.Model)
        ' Passing True picks the base's dummy constructor instead of its model constructor, so
        ' SetTable below decides which table the wrapper uses.
        MyBase.New(True) 'Dummy to prevent recursion
        Dim table = model.Tables(Ifc2x3PrivateConstants.CTableActionRequest)
        SetTable(table, False)
    End Sub

#Region "Datacube wrapped properties"

    ''' <summary>
    ''' The only column this class adds; it holds text, and nothing here checks its format.
    ''' </summary>
    Public Property RequestID As String
        Get
            Return GetStringValue(Ifc2x3PrivateConstants.CColumnRequestID)
        End Get
        Set(value As String)
            SetStringValueIfChanged(Ifc2x3PrivateConstants.CColumnRequestID, value)
        End Set
    End Property

#End Region


End Class
End Namespace
