' Wraps boiler occurrences and boiler types as DataCube rows, built either around an existing row
' or from a model whose table is looked up by a fixed key and bound through SetTable. Each class
' keeps its predefined type as a string under its own attribute key, 71138 for occurrences and
' 71200 for types, so the two values are stored apart even though the property name is shared.
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC2x3

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public Class IfcBoiler
        Inherits IfcEnergyConversionDevice

#Region "Constructors"
        Public Sub New(ByVal row As DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As DataCube.DataModel.Model)
            MyBase.New(True)
            Dim t As DataCube.DataModel.Table = model.Tables(496348)
            SetTable(t, False)
        End Sub
#End Region

#Region "Properties"
        Public Property PredefinedType As String
            Get
                Return GetStringValue(71138)
            End Get
            Set(value As String)
                SetStringValueIfChanged(71138, value)
            End Set
        End Property
#End Region

#Region "Functions"
#End Region

    End Class

    Public Class IfcBoilerType
        Inherits IfcEnergyConversionDeviceType

#Region "Constructors"
        Public Sub New(ByVal row As DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' A type built from a model is bound to table 496380 rather than to the occurrence table
        ''' 496348.
        ''' </summary>
        Public Sub New(ByVal model As DataCube.DataModel.Model)
            MyBase.New(True)
            Dim t As DataCube.DataModel.Table = model.Tables(496380)
            SetTable(t, False)
        End Sub
#End Region

#Region "Properties"
        Public Property PredefinedType As String
            Get
                Return GetStringValue(71200)
            End Get
            Set(value As String)
                SetStringValueIfChanged(71200, value)
            End Set
        End Property
#End Region

#Region "Functions"
#End Region

    End Class
End Namespace
