' Wraps an Ifc4JunctionBoxType row, adding a predefined-type string over its flow fitting type
' base. The model constructor binds a new wrapper to that table.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcJunctionBoxType
    Inherits IfcFlowFittingType

    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(ByVal model As Model)
        MyBase.New(True)

        Me.SetTable(model.Tables("Ifc4JunctionBoxType"), False)
    End Sub

    Public Property PredefinedType As String
        Get
            Return Me.GetStringValue("predefinedType")
        End Get
        Set(ByVal Value As String)

            Me.SetStringValueIfChanged("predefinedType", Value)
        End Set
    End Property

End Class
End Namespace
