' Wraps a Row as an external spatial element and exposes its predefined type as a string, read and
' written through the base class's string-value helpers.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Public Class IfcExternalSpatialElement
    Inherits IfcExternalSpatialStructureElement

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub
    Sub New(model As Model)
        MyBase.New(True)
        Dim tbl As Table
        tbl = model.Tables(__CTE12)
        SetTable(tbl, False)
    End Sub

#Region "Properties"

    Public Property PredefinedType As String
        Set(value As String)
            ' A Nothing value is passed on unchanged, and the getter returns whatever
            ' GetStringValue yields for the same key.
            SetStringValueIfChanged(__CTE68, value)
        End Set
        Get
            Return GetStringValue(__CTE68)
        End Get
    End Property

#End Region

End Class

End Namespace
