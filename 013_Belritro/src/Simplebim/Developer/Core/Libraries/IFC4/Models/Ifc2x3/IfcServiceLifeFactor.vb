' Typed wrapper over an IfcServiceLifeFactor row, built on IfcPropertySetDefinition, with one
' string column, PredefinedType.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    Public Class IfcServiceLifeFactor
        Inherits IfcPropertySetDefinition

        Public Sub New(row As DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As DataCube.DataModel.Model)
            MyBase.New(True)
            Dim table = model.Tables("IfcServiceLifeFactor")
            SetTable(table, False)
        End Sub


        Public Property PredefinedType As String
            Get
                ' Returns the stored text as it is; whatever GetStringValue yields for an unset
                ' column reaches the caller unchanged.
                Return GetStringValue("PredefinedType")
            End Get
            Set(value As String)
                SetStringValueIfChanged("PredefinedType", value)
            End Set
        End Property

    End Class

End Namespace
