' Wraps a material property row holding a specific heat capacity and N20, CO and CO2 contents as
' nullable doubles. Each value is read and written by its column name. The model constructor calls
' the base flag constructor and then binds to the IfcProductsOfCombustionProperties table.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3


    Public Class IfcProductsOfCombustionProperties : Inherits IfcMaterialProperties


        Public Sub New(row As DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub


        Public Sub New(model As DataCube.DataModel.Model)
            MyBase.New(True)
            SetTable(model.Tables("IfcProductsOfCombustionProperties"), False)
        End Sub


        'Attributes:
        '---------------------
        Public Property SpecificHeatCapacity As Double?
            Get
                ' Column keys are literal strings, so renaming a property does not rename its
                ' column. Each key, N20Content included, must match the table's column name
                ' exactly.
                Return GetDoubleValue("SpecificHeatCapacity")
            End Get
            Set(value As Double?)
                SetDoubleValueIfChanged("SpecificHeatCapacity", value)
            End Set
        End Property

        Public Property N20Content As Double?
            Get
                Return GetDoubleValue("N20Content")
            End Get
            Set(value As Double?)
                SetDoubleValueIfChanged("N20Content", value)
            End Set
        End Property

        Public Property COContent As Double?
            Get
                Return GetDoubleValue("COContent")
            End Get
            Set(value As Double?)
                SetDoubleValueIfChanged("COContent", value)
            End Set
        End Property

        Public Property CO2Content As Double?
            Get
                Return GetDoubleValue("CO2Content")
            End Get
            Set(value As Double?)
                SetDoubleValueIfChanged("CO2Content", value)
            End Set
        End Property


    End Class


End Namespace
