' Wraps a thermal material properties row and adds two nullable double attributes,
' SpecificHeatCapacity and ThermalConductivity, to what IfcMaterialProperties provides. Each
' property reads and writes a single attribute slot chosen by the integer of its
' IfcThermalMaterialPropertiesAttribute member.
Option Explicit On

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3


    ''' <summary>
    ''' IfcThermalMaterialProperties
    ''' </summary>
    Public Class IfcThermalMaterialProperties
        Inherits IfcMaterialProperties

        ''' <summary>
        ''' Standard constructor for bound DataModel-Rows.
        ''' </summary>
        Public Sub New(ByVal row As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Constructor for a standalone object 
        ''' not bound to a Model.
        ''' </summary>
        Public Sub New(ByVal model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
            ' Passing True selects the Boolean overload of IfcMaterialProperties instead of its
            ' Row overload, because this object starts without a row. The table is set on the next
            ' lines.
            MyBase.New(True)
            Dim table As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table = model.Tables(CInt(ObjectType.IfcThermalMaterialProperties))
            Me.SetTable(table, False)
        End Sub

        ''' <summary>
        ''' IfcThermalMaterialProperties.SpecificHeatCapacity
        ''' </summary>
        Public Property SpecificHeatCapacity As System.Nullable(Of Double)
            Get
                ' The property type admits Nothing, so callers should check HasValue rather than
                ' assume a number.
                Return GetDoubleValue(CInt(IfcThermalMaterialPropertiesAttribute.SpecificHeatCapacity))
            End Get
            Set(value As System.Nullable(Of Double))
                ' Nothing can be passed through to the setter as well as a number.
                SetDoubleValueIfChanged(CInt(IfcThermalMaterialPropertiesAttribute.SpecificHeatCapacity), value)
            End Set
        End Property

        ''' <summary>
        ''' IfcThermalMaterialProperties.ThermalConductivity
        ''' </summary>
        Public Property ThermalConductivity As System.Nullable(Of Double)
            Get
                Return GetDoubleValue(CInt(IfcThermalMaterialPropertiesAttribute.ThermalConductivity))
            End Get
            Set(value As System.Nullable(Of Double))
                SetDoubleValueIfChanged(CInt(IfcThermalMaterialPropertiesAttribute.ThermalConductivity), value)
            End Set
        End Property


    End Class


End Namespace
