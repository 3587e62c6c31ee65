' Typed wrapper over an IfcServiceLife row that adds a ServiceLifeType string to the inherited
' IfcControl members, read and written under that same column key.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    Public Class IfcServiceLife
        Inherits IfcControl

        Public Sub New(row As DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As DataCube.DataModel.Model)
            ' Uses the same two-step setup as the sibling wrappers: the flag constructor first,
            ' then this entity's table.
            MyBase.New(True)
            Dim table = model.Tables("IfcServiceLife")
            SetTable(table, False)
        End Sub


        Public Property ServiceLifeType As String
            Get
                Return GetStringValue("ServiceLifeType")
            End Get
            Set(value As String)
                SetStringValueIfChanged("ServiceLifeType", value)
            End Set
        End Property

    End Class

End Namespace
