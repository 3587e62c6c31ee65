' Wraps a row as a duct segment type, adding one PredefinedType string to IfcFlowSegmentType. The
' model constructor runs the base's Boolean constructor, then attaches this entity's table.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

Public Class IfcDuctSegmentType : Inherits IfcFlowSegmentType

#Region "Constructors"

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As Model)

        MyBase.New(True)

        Dim todsTable As Table

        todsTable = model.Tables(929684)
        Me.SetTable(todsTable, False)

    End Sub

#End Region

#Region "Hidden Attributes of Entity DuctSegmentType"

    Public Property PredefinedType As String
        Get
            Return Me.GetStringValue(929738)
        End Get
        Set(value As String)
            ' The string is stored as given; nothing here checks it against a set of allowed
            ' values.
            Me.SetStringValueIfChanged(929738, value)
        End Set
    End Property

#End Region

End Class

End Namespace
