' Wraps a heat exchanger record, adding only a predefined type stored as a plain string under
' attribute key 79896 on the underlying row; everything else is inherited.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4


    Public Class IfcHeatExchanger
        Inherits IfcEnergyConversionDevice
        '-------------------------------------------------------------------------------'
        '===============================================================================
        '   CONSTRUCTOR
        '===============================================================================
        Public Sub New(ByVal Row As Row)
            MyBase.New(Row)
        End Sub
        Public Sub New(model As Model)
            ' Chains with True, then binds to the model table under key 497832.
            MyBase.New(True)
            SetTable(model.Tables.Item(497832), False)
        End Sub


        '===============================================================================
        '   ATTRIBUTES
        '===============================================================================
        'ENTITY INHERITED ATTRIBUTES


        'ENTITY ATTRIBUTES
        Public Property PredefinedType() As String
            Get
                ' The type is a String, not an enumeration, so no set of allowed values is checked
                ' in this class; whatever is stored is returned as is.
                Return GetStringValue(79896)
            End Get
            Set(value As String)
                SetStringValueIfChanged(79896, value)
            End Set
        End Property

        'ENTITY INVERSE ATTRIBUTES
    End Class
End Namespace
