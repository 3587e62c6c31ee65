' Wraps a row of the "Ifc2x3::IfcTankType" table as a typed IfcFlowStorageDeviceType with one
' string attribute. A wrapper either takes an existing Row, or looks up that table by name in a
' given model and binds to it through SetTable.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcTankType
    Inherits IfcFlowStorageDeviceType


#Region "Constructors"

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As DataModel.Model)
        MyBase.New(True)
        Const NAME As String = "Ifc2x3::IfcTankType"
        Dim tv As DataModel.Table = model.Tables(NAME)
        SetTable(tv, False)
    End Sub

#End Region 'Constructors


#Region "Values"

    ''' <inheritdoc cref="IfcTankType"/>
    Public Property PredefinedType As String
        Get
            Return GetStringValue("PredefinedType")
        End Get
        Set
            SetStringValueIfChanged("PredefinedType", Value)
        End Set
    End Property

#End Region 'Values

End Class
End Namespace
