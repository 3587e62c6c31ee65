' Wraps a row of the IfcSIUnit table as a typed object, exposing its Prefix and Name columns as
' string properties that read and write through the inherited row helpers.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    Public Class IfcSIUnit
        Inherits IfcNamedUnit

        Public Sub New(row As DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As DataCube.DataModel.Model)
            ' Passes True to the base's flag constructor, then attaches the model's own
            ' "IfcSIUnit" table, with False as the second SetTable argument.
            MyBase.New(True)
            Dim table = model.Tables("IfcSIUnit")
            SetTable(table, False)
        End Sub


        Public Property Prefix As String
            Get
                Return GetStringValue("Prefix")
            End Get
            Set(value As String)
                SetStringValueIfChanged("Prefix", value)
            End Set
        End Property

        Public Property Name As String
            Get
                Return GetStringValue("Name")
            End Get
            Set(value As String)
                SetStringValueIfChanged("Name", value)
            End Set
        End Property

    End Class

End Namespace
