' Typed wrappers over rows of a data-cube Model for flow elements, their abstract type classes,
' footings, and fluid and fuel property sets. Each concrete class has two constructors. One wraps
' a Row the caller already has. The other calls the base with True and then attaches the model
' table named by a string literal through SetTable(table, False). Properties read and write named
' columns: strings through GetStringValue and SetStringValueIfChanged, and numbers as nullable
' doubles. Reference columns are resolved through GetReferencedRow, wrapped by Factory.GetWrapper
' and cast to the expected class. The abstract type classes only forward their constructors.
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC2x3
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    ''' <summary>
    ''' Concrete element wrapper; it adds no columns of its own, so every accessor it has comes from
    ''' IfcDistributionFlowElement.
    ''' </summary>
    Public Class IfcFlowFitting
        Inherits IfcDistributionFlowElement


        ''' <summary>
        ''' Wraps an existing row; no table lookup happens here, so the row must already belong to a
        ''' suitable table.
        ''' </summary>
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Model constructor: the Boolean base overload runs first, then the table is attached; the
        ''' columns are reachable only after SetTable.
        ''' </summary>
        Public Sub New(model As Model)
            MyBase.New(True)
            ' The literal must match the table name in the model; renaming the class does not
            ' change which table is looked up.
            Dim table = model.Tables("IfcFlowFitting")
            SetTable(table, False)
        End Sub
    End Class


    ''' <summary>
    ''' Abstract, with protected constructors, so only subclasses can create it; both overloads pass
    ''' their argument through unchanged.
    ''' </summary>
    Public MustInherit Class IfcFlowFittingType
        Inherits IfcDistributionFlowElementType


        Protected Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Carries the flag that concrete model constructors pass as True down to
        ''' IfcDistributionFlowElementType.
        ''' </summary>
        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub
    End Class


    ''' <summary>
    ''' Unlike the neighbouring flow classes, this one derives from the control element type rather
    ''' than IfcDistributionFlowElementType.
    ''' </summary>
    Public Class IfcFlowInstrumentType
        Inherits IfcDistributionControlElementType


        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table = model.Tables("IfcFlowInstrumentType")
            SetTable(table, False)
        End Sub

        ''' <summary>
        ''' Kept as a plain string; this class checks no allowed values, so any text, including
        ''' Nothing, is handed to the column setter.
        ''' </summary>
        Public Property PredefinedType As String
            Get
                Return GetStringValue("PredefinedType")
            End Get
            Set(value As String)
                SetStringValueIfChanged("PredefinedType", value)
            End Set
        End Property
    End Class


    ''' <summary>
    ''' Concrete type class under IfcFlowControllerType, created the same two ways as the element
    ''' wrappers.
    ''' </summary>
    Public Class IfcFlowMeterType
        Inherits IfcFlowControllerType


        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table = model.Tables("IfcFlowMeterType")
            SetTable(table, False)
        End Sub

        ''' <summary>
        ''' Same string handling as IfcFlowInstrumentType.PredefinedType; the value goes straight to
        ''' SetStringValueIfChanged.
        ''' </summary>
        Public Property PredefinedType As String
            Get
                Return GetStringValue("PredefinedType")
            End Get
            Set(value As String)
                SetStringValueIfChanged("PredefinedType", value)
            End Set
        End Property
    End Class


    ''' <summary>
    ''' Element wrapper with no columns of its own; it is built the same two ways as IfcFlowFitting.
    ''' </summary>
    Public Class IfcFlowMovingDevice
        Inherits IfcDistributionFlowElement


        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table = model.Tables("IfcFlowMovingDevice")
            SetTable(table, False)
        End Sub
    End Class


    ''' <summary>
    ''' Abstract type base; it only forwards the row or Boolean constructor to its parent.
    ''' </summary>
    Public MustInherit Class IfcFlowMovingDeviceType
        Inherits IfcDistributionFlowElementType


        Protected Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub
    End Class


    ''' <summary>
    ''' Element wrapper with no columns of its own, bound to the "IfcFlowSegment" table.
    ''' </summary>
    Public Class IfcFlowSegment
        Inherits IfcDistributionFlowElement


        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table = model.Tables("IfcFlowSegment")
            SetTable(table, False)
        End Sub
    End Class


    ''' <summary>
    ''' Abstract type base for segments; it only forwards constructors.
    ''' </summary>
    Public MustInherit Class IfcFlowSegmentType
        Inherits IfcDistributionFlowElementType


        Protected Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub
    End Class


    ''' <summary>
    ''' Element wrapper with no columns of its own, bound to the "IfcFlowStorageDevice" table.
    ''' </summary>
    Public Class IfcFlowStorageDevice
        Inherits IfcDistributionFlowElement


        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table = model.Tables("IfcFlowStorageDevice")
            SetTable(table, False)
        End Sub
    End Class


    ''' <summary>
    ''' Abstract type base for storage devices; it only forwards constructors.
    ''' </summary>
    Public MustInherit Class IfcFlowStorageDeviceType
        Inherits IfcDistributionFlowElementType


        Protected Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub
    End Class


    ''' <summary>
    ''' Element wrapper with no columns of its own, bound to the "IfcFlowTerminal" table.
    ''' </summary>
    Public Class IfcFlowTerminal
        Inherits IfcDistributionFlowElement


        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table = model.Tables("IfcFlowTerminal")
            SetTable(table, False)
        End Sub
    End Class


    ''' <summary>
    ''' Abstract type base for terminals; it only forwards constructors.
    ''' </summary>
    Public MustInherit Class IfcFlowTerminalType
        Inherits IfcDistributionFlowElementType


        Protected Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub
    End Class


    ''' <summary>
    ''' Element wrapper with no columns of its own, bound to the "IfcFlowTreatmentDevice" table.
    ''' </summary>
    Public Class IfcFlowTreatmentDevice
        Inherits IfcDistributionFlowElement


        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table = model.Tables("IfcFlowTreatmentDevice")
            SetTable(table, False)
        End Sub
    End Class


    ''' <summary>
    ''' Abstract type base for treatment devices; it only forwards constructors.
    ''' </summary>
    Public MustInherit Class IfcFlowTreatmentDeviceType
        Inherits IfcDistributionFlowElementType


        Protected Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub
    End Class


    ''' <summary>
    ''' Property set with three kinds of column: source strings, references to time series or a
    ''' material, and single nullable numbers.
    ''' </summary>
    Public Class IfcFluidFlowProperties
        Inherits IfcPropertySetDefinition


        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table = model.Tables("IfcFluidFlowProperties")
            SetTable(table, False)
        End Sub

        Public Property PropertySource As String
            Get
                Return GetStringValue("PropertySource")
            End Get
            Set(value As String)
                SetStringValueIfChanged("PropertySource", value)
            End Set
        End Property

        Public Property FlowConditionTimeSeries As IfcTimeSeries
            Get
                ' GetReferencedRow finds the linked row, Factory.GetWrapper wraps it, and TryCast
                ' gives Nothing instead of throwing when the wrapper is not an IfcTimeSeries.
                Return TryCast(Factory.GetWrapper(GetReferencedRow("FlowConditionTimeSeries")), IfcTimeSeries)
            End Get
            Set(value As IfcTimeSeries)
                ' The setter reads value.Row, so assigning Nothing raises a NullReferenceException
                ' before SetReferencedRow is reached.
                SetReferencedRow("FlowConditionTimeSeries", value.Row)
            End Set
        End Property

        Public Property VelocityTimeSeries As IfcTimeSeries
            Get
                ' Same lookup, wrap and cast as FlowConditionTimeSeries, only on the
                ' "VelocityTimeSeries" column.
                Return TryCast(Factory.GetWrapper(GetReferencedRow("VelocityTimeSeries")), IfcTimeSeries)
            End Get
            Set(value As IfcTimeSeries)
                SetReferencedRow("VelocityTimeSeries", value.Row)
            End Set
        End Property

        Public Property FlowrateTimeSeries As IfcTimeSeries
            Get
                Return TryCast(Factory.GetWrapper(GetReferencedRow("FlowrateTimeSeries")), IfcTimeSeries)
            End Get
            Set(value As IfcTimeSeries)
                SetReferencedRow("FlowrateTimeSeries", value.Row)
            End Set
        End Property

        ''' <summary>
        ''' Same reference pattern as the time series properties, but the wrapper is cast to
        ''' IfcMaterial, so a linked row of another kind reads as Nothing.
        ''' </summary>
        Public Property Fluid As IfcMaterial
            Get
                Return TryCast(Factory.GetWrapper(GetReferencedRow("Fluid")), IfcMaterial)
            End Get
            Set(value As IfcMaterial)
                ' As with the other references, assigning Nothing fails on value.Row.
                SetReferencedRow("Fluid", value.Row)
            End Set
        End Property

        Public Property PressureTimeSeries As IfcTimeSeries
            Get
                Return TryCast(Factory.GetWrapper(GetReferencedRow("PressureTimeSeries")), IfcTimeSeries)
            End Get
            Set(value As IfcTimeSeries)
                SetReferencedRow("PressureTimeSeries", value.Row)
            End Set
        End Property

        ''' <summary>
        ''' Free-text companion to PropertySource; both are stored as separate string columns with
        ''' no cross-check here.
        ''' </summary>
        Public Property UserDefinedPropertySource As String
            Get
                Return GetStringValue("UserDefinedPropertySource")
            End Get
            Set(value As String)
                SetStringValueIfChanged("UserDefinedPropertySource", value)
            End Set
        End Property

        Public Property WetBulbTemperatureTimeSeries As IfcTimeSeries
            Get
                ' Same lookup, wrap and cast pattern; a missing or differently typed link reads as
                ' Nothing.
                Return TryCast(Factory.GetWrapper(GetReferencedRow("WetBulbTemperatureTimeSeries")), IfcTimeSeries)
            End Get
            Set(value As IfcTimeSeries)
                SetReferencedRow("WetBulbTemperatureTimeSeries", value.Row)
            End Set
        End Property

        Public Property TemperatureTimeSeries As IfcTimeSeries
            Get
                Return TryCast(Factory.GetWrapper(GetReferencedRow("TemperatureTimeSeries")), IfcTimeSeries)
            End Get
            Set(value As IfcTimeSeries)
                SetReferencedRow("TemperatureTimeSeries", value.Row)
            End Set
        End Property

        ''' <summary>
        ''' A nullable double lets Nothing stand for an unset value; the setter passes Nothing on to
        ''' SetDoubleValueIfChanged rather than turning it into 0.
        ''' </summary>
        Public Property FlowConditionSingleValue As System.Nullable(Of Double)
            Get
                Return GetDoubleValue("FlowConditionSingleValue")
            End Get
            Set(value As System.Nullable(Of Double))
                SetDoubleValueIfChanged("FlowConditionSingleValue", value)
            End Set
        End Property

        Public Property VelocitySingleValue As System.Nullable(Of Double)
            Get
                Return GetDoubleValue("VelocitySingleValue")
            End Get
            Set(value As System.Nullable(Of Double))
                SetDoubleValueIfChanged("VelocitySingleValue", value)
            End Set
        End Property

        ''' <summary>
        ''' Like the other single values, no unit or range is applied; for example, 101325 is stored
        ''' and read back as 101325.
        ''' </summary>
        Public Property PressureSingleValue As System.Nullable(Of Double)
            Get
                Return GetDoubleValue("PressureSingleValue")
            End Get
            Set(value As System.Nullable(Of Double))
                SetDoubleValueIfChanged("PressureSingleValue", value)
            End Set
        End Property
    End Class


    ''' <summary>
    ''' Building element wrapper whose only added column is the string PredefinedType.
    ''' </summary>
    Public Class IfcFooting
        Inherits IfcBuildingElement


        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table = model.Tables("IfcFooting")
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


    ''' <summary>
    ''' Material property wrapper with three nullable double columns and no references.
    ''' </summary>
    Public Class IfcFuelProperties
        Inherits IfcMaterialProperties


        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Dim table = model.Tables("IfcFuelProperties")
            SetTable(table, False)
        End Sub

        ''' <summary>
        ''' For example, assigning 0.85 writes 0.85 to "CarbonContent", and assigning Nothing passes
        ''' Nothing to the setter.
        ''' </summary>
        Public Property CarbonContent As System.Nullable(Of Double)
            Get
                Return GetDoubleValue("CarbonContent")
            End Get
            Set(value As System.Nullable(Of Double))
                SetDoubleValueIfChanged("CarbonContent", value)
            End Set
        End Property

        ''' <summary>
        ''' LowerHeatingValue and HigherHeatingValue are independent columns; the class does not
        ''' check that the lower value is smaller than the higher one.
        ''' </summary>
        Public Property LowerHeatingValue As System.Nullable(Of Double)
            Get
                Return GetDoubleValue("LowerHeatingValue")
            End Get
            Set(value As System.Nullable(Of Double))
                SetDoubleValueIfChanged("LowerHeatingValue", value)
            End Set
        End Property

        Public Property HigherHeatingValue As System.Nullable(Of Double)
            Get
                Return GetDoubleValue("HigherHeatingValue")
            End Get
            Set(value As System.Nullable(Of Double))
                SetDoubleValueIfChanged("HigherHeatingValue", value)
            End Set
        End Property
    End Class

End Namespace
