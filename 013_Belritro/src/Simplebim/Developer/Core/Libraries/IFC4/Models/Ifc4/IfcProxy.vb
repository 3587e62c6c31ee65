' Wraps an IfcProxy row, from an existing row or the model's table, and exposes two string
' columns, ProxyType and Tag, each read and written through the string accessors under its own
' column name.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcProxy
    Inherits IfcProduct

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As Model)
        MyBase.New(True)
        ' Looks up the table by its exact name before binding it.
        Dim table As Table = model.Tables("IfcProxy")
        SetTable(table, False)
    End Sub
#Region "ProxyType"

    Public Property ProxyType() As String
        Get
            Return GetStringValue("ProxyType")
        End Get
        Set
            SetStringValueIfChanged("ProxyType", value)
        End Set
    End Property

#End Region

#Region "Tag"

    Public Property Tag() As String
        Get
            Return GetStringValue("Tag")
        End Get
        Set
            SetStringValueIfChanged("Tag", value)
        End Set
    End Property

#End Region

End Class

End Namespace
