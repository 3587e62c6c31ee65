' Wraps a heat exchanger type record, adding only a predefined type kept as a plain string under
' attribute key 79972 on the underlying row; all other data is inherited.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4


    Public Class IfcHeatExchangerType
        Inherits IfcEnergyConversionDeviceType
        '-------------------------------------------------------------------------------'
        '===============================================================================
        '   CONSTRUCTOR
        '===============================================================================
        Public Sub New(ByVal Row As Row)
            MyBase.New(Row)
        End Sub
        Public Sub New(model As Model)
            ' Chains with True before binding to the model table under key 497878.
            MyBase.New(True)
            SetTable(model.Tables.Item(497878), False)
        End Sub


        '===============================================================================
        '   ATTRIBUTES
        '===============================================================================
        'ENTITY INHERITED ATTRIBUTES


        'ENTITY ATTRIBUTES
        Public Property PredefinedType() As String
            Get
                ' Being a String, the value is passed through in both directions without being
                ' checked against any list of allowed values here.
                Return GetStringValue(79972)
            End Get
            Set(value As String)
                SetStringValueIfChanged(79972, value)
            End Set
        End Property

        'ENTITY INVERSE ATTRIBUTES
    End Class
End Namespace
