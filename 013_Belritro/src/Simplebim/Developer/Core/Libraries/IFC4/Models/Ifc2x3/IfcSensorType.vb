' Typed wrapper over an IfcSensorType row whose only own member, PredefinedType, is kept as a
' plain string, so no value check happens in this class.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    Public Class IfcSensorType
        Inherits IfcDistributionControlElementType

        Public Sub New(row As DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As DataCube.DataModel.Model)
            ' The literal key must name this entity's table in model.Tables.
            MyBase.New(True)
            Dim table = model.Tables("IfcSensorType")
            SetTable(table, False)
        End Sub


        Public Property PredefinedType As String
            Get
                Return GetStringValue("PredefinedType")
            End Get
            Set(value As String)
                SetStringValueIfChanged("PredefinedType", value)
            End Set
        End Property

    End Class

End Namespace
