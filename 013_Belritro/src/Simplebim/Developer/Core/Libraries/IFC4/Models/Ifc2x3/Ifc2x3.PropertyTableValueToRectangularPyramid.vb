' Each class wraps one IFC entity stored as a row in a data-cube Model, and exposes that row's
' columns as typed properties. Every class has two public constructors: one wraps an existing Row,
' and the other passes True to the base and then binds the wrapper to the Model table whose name
' matches the class. Properties get and set values through base helpers keyed by column name.
' Reference properties turn a stored row reference back into a wrapper through Factory.GetWrapper.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

''' <summary>
''' Wraps a property whose value is a table. It adds an expression string and two unit references to
''' the columns inherited from IfcSimpleProperty.
''' </summary>
Public Class IfcPropertyTableValue
        Inherits IfcSimpleProperty

#Region "Constructors"

        ''' <summary>
        ''' Wraps a row that already exists, for example one returned by Factory.GetWrapper. The
        ''' base constructor keeps the row, and no table lookup takes place.
        ''' </summary>
        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Builds a wrapper for the given model. MyBase.New(True) picks the base's Boolean
        ''' overload, which every class here passes down to its parent, and SetTable then attaches
        ''' the wrapper to this entity's own table.
        ''' </summary>
        Public Sub New(ByVal model As Model)
            MyBase.New(True)

            ' The string must equal the table name in the model exactly. This is what sends the
            ' new wrapper to the IfcPropertyTableValue table rather than to a parent type's table.
            Dim table As Table = model.Tables.Item("IfcPropertyTableValue")
            SetTable(table, False)
        End Sub

#End Region

        ''' <summary>
        ''' Reads and writes the "Expression" column. The getter and setter share that literal, so a
        ''' rename must change both of them.
        ''' </summary>
        Public Property Expression As String
            Get
                Return GetStringValue("Expression")
            End Get
            Set(value As String)
                SetStringValueIfChanged("Expression", value)
            End Set
        End Property

        ''' <summary>
        ''' Holds a reference to another entity's row, not a copied value. The static type is the
        ''' general Ifc2x3Base, so callers must cast to the unit class they expect.
        ''' </summary>
        Public Property DefiningUnit As Ifc2x3Base
            Get
                ' GetReferencedRow returns the referenced Row. Factory.GetWrapper then picks the
                ' wrapper class for that row, so the runtime type can be any subclass.
                Return Factory.GetWrapper(GetReferencedRow("DefiningUnit"))
            End Get
            Set(value As Ifc2x3Base)
                ' The setter reads value.Row, so it needs a non-Nothing wrapper, and only the row
                ' link is stored.
                SetReferencedRow("DefiningUnit", value.Row)
            End Set
        End Property

        ''' <summary>
        ''' Same pattern as DefiningUnit, applied to the "DefinedUnit" column.
        ''' </summary>
        Public Property DefinedUnit As Ifc2x3Base
            Get
                Return Factory.GetWrapper(GetReferencedRow("DefinedUnit"))
            End Get
            Set(value As Ifc2x3Base)
                SetReferencedRow("DefinedUnit", value.Row)
            End Set
        End Property

    End Class


''' <summary>
''' Flow-controller type wrapper that adds only a predefined-type column.
''' </summary>
Public Class IfcProtectiveDeviceType
        Inherits IfcFlowControllerType

#Region "Constructors"

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)

            Dim table As Table = model.Tables.Item("IfcProtectiveDeviceType")
            SetTable(table, False)
        End Sub

#End Region

        ''' <summary>
        ''' The value is kept as a free string, so nothing here limits it to a fixed set of
        ''' enumeration values.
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
''' Product wrapper that adds two string columns, ProxyType and Tag.
''' </summary>
Public Class IfcProxy
        Inherits IfcProduct

#Region "Constructors"

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)

            Dim table As Table = model.Tables.Item("IfcProxy")
            SetTable(table, False)
        End Sub

#End Region

        Public Property ProxyType As String
            Get
                Return GetStringValue("ProxyType")
            End Get
            Set(value As String)
                SetStringValueIfChanged("ProxyType", value)
            End Set
        End Property

        ''' <summary>
        ''' Tag is kept as plain text in the "Tag" column, with no format check in this getter or
        ''' setter.
        ''' </summary>
        Public Property Tag As String
            Get
                Return GetStringValue("Tag")
            End Get
            Set(value As String)
                SetStringValueIfChanged("Tag", value)
            End Set
        End Property

    End Class


''' <summary>
''' Flow-moving-device type wrapper whose only column of its own is PredefinedType.
''' </summary>
Public Class IfcPumpType
        Inherits IfcFlowMovingDeviceType

#Region "Constructors"

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)

            Dim table As Table = model.Tables.Item("IfcPumpType")
            SetTable(table, False)
        End Sub

#End Region

        ''' <summary>
        ''' Same string-backed PredefinedType pattern as the other type classes in this namespace.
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
''' The quantity wrappers from here through IfcQuantityWeight declare no properties of their own.
''' All their values come through IfcPhysicalSimpleQuantity, and each one differs only in the table
''' name it binds to.
''' </summary>
Public Class IfcQuantityArea
        Inherits IfcPhysicalSimpleQuantity

#Region "Constructors"

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)

            Dim table As Table = model.Tables.Item("IfcQuantityArea")
            SetTable(table, False)
        End Sub

#End Region

    End Class


Public Class IfcQuantityCount
        Inherits IfcPhysicalSimpleQuantity

#Region "Constructors"

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)

            ' Uses the "IfcQuantityCount" table, so a count quantity created from a model lands in
            ' its own table.
            Dim table As Table = model.Tables.Item("IfcQuantityCount")
            SetTable(table, False)
        End Sub

#End Region

    End Class


Public Class IfcQuantityLength
        Inherits IfcPhysicalSimpleQuantity

#Region "Constructors"

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)

            Dim table As Table = model.Tables.Item("IfcQuantityLength")
            SetTable(table, False)
        End Sub

#End Region

    End Class


Public Class IfcQuantityTime
        Inherits IfcPhysicalSimpleQuantity

#Region "Constructors"

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)

            ' Time quantity, bound to the "IfcQuantityTime" table.
            Dim table As Table = model.Tables.Item("IfcQuantityTime")
            SetTable(table, False)
        End Sub

#End Region

    End Class


Public Class IfcQuantityVolume
        Inherits IfcPhysicalSimpleQuantity

#Region "Constructors"

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)

            Dim table As Table = model.Tables.Item("IfcQuantityVolume")
            SetTable(table, False)
        End Sub

#End Region

    End Class


Public Class IfcQuantityWeight
        Inherits IfcPhysicalSimpleQuantity

#Region "Constructors"

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)

            Dim table As Table = model.Tables.Item("IfcQuantityWeight")
            SetTable(table, False)
        End Sub

#End Region

    End Class


''' <summary>
''' Callout wrapper that adds no columns. Its constructors only pick the "IfcRadiusDimension" table.
''' </summary>
Public Class IfcRadiusDimension
        Inherits IfcDimensionCurveDirectedCallout

#Region "Constructors"

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)

            Dim table As Table = model.Tables.Item("IfcRadiusDimension")
            SetTable(table, False)
        End Sub

#End Region

    End Class


''' <summary>
''' Building-element wrapper with a PredefinedType column.
''' </summary>
Public Class IfcRailing
        Inherits IfcBuildingElement

#Region "Constructors"

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)

            Dim table As Table = model.Tables.Item("IfcRailing")
            SetTable(table, False)
        End Sub

#End Region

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
''' Type object for railings. Its shape matches IfcRailing but it inherits from
''' IfcBuildingElementType.
''' </summary>
Public Class IfcRailingType
        Inherits IfcBuildingElementType

#Region "Constructors"

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)

            Dim table As Table = model.Tables.Item("IfcRailingType")
            SetTable(table, False)
        End Sub

#End Region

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
''' Ramp wrapper that stores its shape in a "ShapeType" column, not in a PredefinedType column.
''' </summary>
Public Class IfcRamp
        Inherits IfcBuildingElement

#Region "Constructors"

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)

            Dim table As Table = model.Tables.Item("IfcRamp")
            SetTable(table, False)
        End Sub

#End Region

        Public Property ShapeType As String
            Get
                Return GetStringValue("ShapeType")
            End Get
            Set(value As String)
                SetStringValueIfChanged("ShapeType", value)
            End Set
        End Property

    End Class


''' <summary>
''' Ramp flight wrapper that adds no columns of its own.
''' </summary>
Public Class IfcRampFlight
        Inherits IfcBuildingElement

#Region "Constructors"

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)

            Dim table As Table = model.Tables.Item("IfcRampFlight")
            SetTable(table, False)
        End Sub

#End Region

    End Class


''' <summary>
''' Type wrapper for ramp flights, with a string PredefinedType.
''' </summary>
Public Class IfcRampFlightType
        Inherits IfcBuildingElementType

#Region "Constructors"

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)

            Dim table As Table = model.Tables.Item("IfcRampFlightType")
            SetTable(table, False)
        End Sub

#End Region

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
''' Bezier curve wrapper that adds a list of weights.
''' </summary>
Public Class IfcRationalBezierCurve
        Inherits IfcBezierCurve

#Region "Constructors"

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)

            Dim table As Table = model.Tables.Item("IfcRationalBezierCurve")
            SetTable(table, False)
        End Sub

#End Region

        ''' <summary>
        ''' The weights are read and written as a whole List(Of Double) through the base list
        ''' helpers, one value for each list element.
        ''' </summary>
        Public Property WeightsData As List(Of Double)
            Get
                Return GetDoubleValueList("WeightsData")
            End Get
            Set(value As List(Of Double))
                SetDoubleValueList("WeightsData", value)
            End Set
        End Property

    End Class


''' <summary>
''' Hollow rectangle profile. It inherits from IfcRectangleProfileDef, so it depends on that class
''' offering a Boolean constructor.
''' </summary>
Public Class IfcRectangleHollowProfileDef
        Inherits IfcRectangleProfileDef

#Region "Constructors"

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub
        Public Sub New(ByVal model As Model)
            ' Reaches IfcRectangleProfileDef's protected Boolean constructor. Without that
            ' overload this call would not compile, because the parent's public constructors take
            ' a Row or a Model.
            MyBase.New(True)

        ' Looks up the hollow type's own table. The parent constructor chain never calls SetTable,
        ' so the wrapper is bound only here.
        Dim table As Table = model.Tables.Item("IfcRectangleHollowProfileDef")
        SetTable(table, False)
        End Sub

#End Region

    End Class


''' <summary>
''' Solid rectangle profile. It is also the base class of IfcRectangleHollowProfileDef.
''' </summary>
Public Class IfcRectangleProfileDef
        Inherits IfcParameterizedProfileDef

#Region "Constructors"

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub
        ''' <summary>
        ''' Protected pass-through that lets subclasses call MyBase.New(True) and then bind their
        ''' own table. It performs no table lookup itself.
        ''' </summary>
        Protected Sub New(ByVal dummy As Boolean)
            MyBase.New(dummy)
        End Sub
        ''' <summary>
        ''' Public constructor that binds the wrapper to the rectangle profile table.
        ''' </summary>
        Public Sub New(ByVal model As Model)
            MyBase.New(True)

        Dim table As Table = model.Tables.Item("IfcRectangleProfileDef")
        SetTable(table, False)
        End Sub

#End Region

    End Class


''' <summary>
''' Constructive-solid-geometry primitive wrapper with no columns of its own.
''' </summary>
Public Class IfcRectangularPyramid
        Inherits IfcCsgPrimitive3D

#Region "Constructors"

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)

            ' Binds the new wrapper to the "IfcRectangularPyramid" table in the given model.
            Dim table As Table = model.Tables.Item("IfcRectangularPyramid")
            SetTable(table, False)
        End Sub

#End Region

    End Class

End Namespace
