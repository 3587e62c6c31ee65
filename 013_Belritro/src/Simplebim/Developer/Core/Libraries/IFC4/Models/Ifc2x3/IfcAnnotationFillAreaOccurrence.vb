' Wraps a row of the IFC2x3 annotation fill area occurrence table. It adds a fill style target
' point and a global-or-local value, kept as a string, to the IfcAnnotationOccurrence members.
Option Explicit On
Imports Belritro.Simplebim.Developer.Core.DataCube

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcAnnotationFillAreaOccurrence
    Inherits IfcAnnotationOccurrence

    Public Sub New(row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As DataCube.DataModel.Model)
        MyBase.New(True) 'Dummy to prevent recursion
        Dim table = model.Tables(Ifc2x3PrivateConstants.CTableAnnotationFillAreaOccurrence)
        SetTable(table, False)
    End Sub

#Region "Datacube wrapped properties"

    Public Property FillStyleTarget As IfcPoint
        Get
            ' Yields Nothing when the referenced row's wrapper is not an IfcPoint.
            Return TryCast(Factory.GetWrapper(GetReferencedRow(Ifc2x3PrivateConstants.CColumnFillStyleTarget)), IfcPoint)
        End Get
        Set(value As IfcPoint)
            ' value must not be Nothing, since its Row is read directly.
            SetReferencedRow(Ifc2x3PrivateConstants.CColumnFillStyleTarget, value.Row)
        End Set
    End Property

    ''' <summary>
    ''' Held as plain text; nothing here limits it to particular values.
    ''' </summary>
    Public Property GlobalOrLocal As String
        Get
            Return GetStringValue(Ifc2x3PrivateConstants.CColumnGlobalOrLocal)
        End Get
        Set(value As String)
            SetStringValueIfChanged(Ifc2x3PrivateConstants.CColumnGlobalOrLocal, value)
        End Set
    End Property

#End Region

End Class
End Namespace
