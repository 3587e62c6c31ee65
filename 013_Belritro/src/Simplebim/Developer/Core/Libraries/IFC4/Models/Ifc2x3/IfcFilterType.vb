' Wraps a filter type row and adds PredefinedType, a string column read and written through the
' base's string accessors.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.Ifc2x3

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    Public Class IfcFilterType
        Inherits IfcFlowTreatmentDeviceType

        Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Sub New(model As Model)
            MyBase.New(True)
            ' After the base's Boolean constructor runs, the model's IfcFilterType table is given
            ' to SetTable as the table for the newly created wrapper.
            Dim t = model.Tables(Tables.IfcFilterType)
            Call SetTable(t, False)
        End Sub

        Property PredefinedType() As String
            Get
                Return GetStringValue(Fields.PredefinedType)
            End Get
            Set(ByVal Value As String)
                SetStringValueIfChanged(Fields.PredefinedType, Value)
            End Set
        End Property
    End Class

End Namespace
