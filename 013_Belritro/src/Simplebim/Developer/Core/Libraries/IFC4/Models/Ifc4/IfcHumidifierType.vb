' Wraps a humidifier type record, adding only a predefined type held as a plain string under
' attribute key 80126 on the underlying row; all other data is inherited.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4


    Public Class IfcHumidifierType
        Inherits IfcEnergyConversionDeviceType
        '-------------------------------------------------------------------------------'
        '===============================================================================
        '   CONSTRUCTOR
        '===============================================================================
        Public Sub New(ByVal Row As Row)
            MyBase.New(Row)
        End Sub
        Public Sub New(model As Model)
            ' Chains with True, then binds this object to the model table under key 497972.
            MyBase.New(True)
            SetTable(model.Tables.Item(497972), False)
        End Sub


        '===============================================================================
        '   ATTRIBUTES
        '===============================================================================
        'ENTITY INHERITED ATTRIBUTES


        'ENTITY ATTRIBUTES
        Public Property PredefinedType() As String
            Get
                ' A plain String in both directions, so this class checks the value against no
                ' list of allowed values.
                Return GetStringValue(80126)
            End Get
            Set(value As String)
                SetStringValueIfChanged(80126, value)
            End Set
        End Property

        'ENTITY INVERSE ATTRIBUTES
    End Class
End Namespace
