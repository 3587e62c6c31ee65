' Wraps rows of a DataCube data model as typed IFC4 entity objects for slabs, a slippage
' connection condition, solar devices, spaces, space heaters, spatial elements and spatial zones.
' Each concrete class can be built in two ways. One wraps an existing row, which goes straight to
' the base constructor. The other takes a model: the Boolean base constructor runs first, then the
' class looks up its own table by a fixed numeric key and binds it with SetTable. Properties keep
' no fields of their own, because each getter and setter pair passes one numeric key to the
' inherited string or measure accessors, so all state lives in the row. Abstract classes have only
' protected constructors and hold the properties their subclasses share.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    ''' <summary>
    ''' IfcSlab is concrete and is also a base class: besides the row and model constructors, it
    ''' offers a protected Boolean constructor for the two slab case classes below.
    ''' </summary>
    Public Class IfcSlab

        Inherits IfcBuildingElement

        Public Sub New(row As DataCube.DataModel.Row)
            MyBase.New(row)

        End Sub

        ''' <summary>
        ''' Forwards the flag unchanged and does no table lookup, unlike the model constructor, so a
        ''' subclass that calls it binds only its own table.
        ''' </summary>
        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub

        ''' <summary>
        ''' MyBase.New must be the first statement in a Visual Basic constructor, so the Boolean
        ''' base constructor runs before the table is looked up by key in the given model and bound.
        ''' </summary>
        Public Sub New(model As DataCube.DataModel.Model)
            MyBase.New(True)

            Dim table As DataCube.DataModel.Table = model.Tables.Item(489308)
            SetTable(table, False)
        End Sub

        ''' <summary>
        ''' Getter and setter use the same key, so the value written through the setter is the one
        ''' the getter reads back from the row.
        ''' </summary>
        Public Property PredefinedType As [String]
            Get
                Return GetStringValue(84782)
            End Get
            Set(v As [String])
                SetStringValueIfChanged(84782, v)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Inherits PredefinedType from IfcSlab, so it reads and writes through IfcSlab's key even
    ''' though its model constructor binds a different table.
    ''' </summary>
    Public Class IfcSlabElementedCase

        Inherits IfcSlab

        Public Sub New(row As DataCube.DataModel.Row)
            MyBase.New(row)

        End Sub


        ''' <summary>
        ''' Calls IfcSlab's protected Boolean constructor rather than IfcSlab's model constructor,
        ''' so IfcSlab's table key is never used and only this class's key picks the table.
        ''' </summary>
        Public Sub New(model As DataCube.DataModel.Model)
            MyBase.New(True)

            Dim table As DataCube.DataModel.Table = model.Tables.Item(489336)
            SetTable(table, False)
        End Sub

    End Class

    ''' <summary>
    ''' Same shape as the elemented case: it declares no properties and differs only in the table
    ''' key used on the model path.
    ''' </summary>
    Public Class IfcSlabStandardCase

        Inherits IfcSlab

        Public Sub New(row As DataCube.DataModel.Row)
            MyBase.New(row)

        End Sub


        Public Sub New(model As DataCube.DataModel.Model)
            MyBase.New(True)

            Dim table As DataCube.DataModel.Table = model.Tables.Item(489390)
            SetTable(table, False)
        End Sub

    End Class

    ''' <summary>
    ''' The type class has its own PredefinedType key, different from IfcSlab's, so setting it on a
    ''' slab type leaves the value stored for a slab untouched, and the reverse also holds.
    ''' </summary>
    Public Class IfcSlabType

        Inherits IfcBuildingElementType

        Public Sub New(row As DataCube.DataModel.Row)
            MyBase.New(row)

        End Sub

        Public Sub New(model As DataCube.DataModel.Model)
            MyBase.New(True)

            Dim table As DataCube.DataModel.Table = model.Tables.Item(489442)
            SetTable(table, False)
        End Sub

        Public Property PredefinedType As [String]
            Get
                Return GetStringValue(84840)
            End Get
            Set(v As [String])
                SetStringValueIfChanged(84840, v)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Has one nullable measure property per axis. The three keys are distinct, so each axis is
    ''' stored and changed on its own.
    ''' </summary>
    Public Class IfcSlippageConnectionCondition

        Inherits IfcStructuralConnectionCondition

        Public Sub New(row As DataCube.DataModel.Row)
            MyBase.New(row)

        End Sub

        Public Sub New(model As DataCube.DataModel.Model)
            MyBase.New(True)

            Dim table As DataCube.DataModel.Table = model.Tables.Item(481700)
            SetTable(table, False)
        End Sub

        ''' <summary>
        ''' Nullable Double lets an unset value come back as Nothing instead of a number, so callers
        ''' must check HasValue before doing arithmetic. The setter's type also accepts Nothing.
        ''' </summary>
        Public Property SlippageX As [Nullable](Of [Double])
            Get
                Return GetMeasureValue(113036)
            End Get
            Set(v As [Nullable](Of [Double]))
                SetMeasureValueIfChanged(113036, v)
            End Set
        End Property

        Public Property SlippageY As [Nullable](Of [Double])
            Get
                Return GetMeasureValue(113130)
            End Get
            Set(v As [Nullable](Of [Double]))
                SetMeasureValueIfChanged(113130, v)
            End Set
        End Property

        Public Property SlippageZ As [Nullable](Of [Double])
            Get
                Return GetMeasureValue(113224)
            End Get
            Set(v As [Nullable](Of [Double]))
                SetMeasureValueIfChanged(113224, v)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Follows the same pattern as the slab classes, with its own table key and PredefinedType key.
    ''' </summary>
    Public Class IfcSolarDevice

        Inherits IfcEnergyConversionDevice

        Public Sub New(row As DataCube.DataModel.Row)
            MyBase.New(row)

        End Sub

        Public Sub New(model As DataCube.DataModel.Model)
            MyBase.New(True)

            Dim table As DataCube.DataModel.Table = model.Tables.Item(495732)
            SetTable(table, False)
        End Sub

        Public Property PredefinedType As [String]
            Get
                Return GetStringValue(84906)
            End Get
            Set(v As [String])
                SetStringValueIfChanged(84906, v)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' The device type's PredefinedType key differs from the device's key.
    ''' </summary>
    Public Class IfcSolarDeviceType

        Inherits IfcEnergyConversionDeviceType

        Public Sub New(row As DataCube.DataModel.Row)
            MyBase.New(row)

        End Sub

        Public Sub New(model As DataCube.DataModel.Model)
            MyBase.New(True)

            Dim table As DataCube.DataModel.Table = model.Tables.Item(495774)
            SetTable(table, False)
        End Sub

        Public Property PredefinedType As [String]
            Get
                Return GetStringValue(84978)
            End Get
            Set(v As [String])
                SetStringValueIfChanged(84978, v)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' MustInherit, with only protected constructors and no model constructor, so an instance
    ''' exists only as a concrete subclass that supplies its own table.
    ''' </summary>
    Public MustInherit Class IfcSolidModel

        Inherits IfcGeometricRepresentationItem

        Protected Sub New(row As DataCube.DataModel.Row)
            MyBase.New(row)

        End Sub

        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub
    End Class

    ''' <summary>
    ''' Gets LongName from IfcSpatialElement and CompositionType from IfcSpatialStructureElement,
    ''' and adds PredefinedType and ElevationWithFlooring here.
    ''' </summary>
    Public Class IfcSpace

        Inherits IfcSpatialStructureElement

        Public Sub New(row As DataCube.DataModel.Row)
            MyBase.New(row)

        End Sub

        Public Sub New(model As DataCube.DataModel.Model)
            MyBase.New(True)

            Dim table As DataCube.DataModel.Table = model.Tables.Item(487324)
            SetTable(table, False)
        End Sub

        Public Property PredefinedType As [String]
            Get
                Return GetStringValue(85058)
            End Get
            Set(v As [String])
                SetStringValueIfChanged(85058, v)
            End Set
        End Property

        ''' <summary>
        ''' A nullable measure like the slippage values, so a space with no stored elevation returns
        ''' Nothing, not zero.
        ''' </summary>
        Public Property ElevationWithFlooring As [Nullable](Of [Double])
            Get
                Return GetMeasureValue(27892)
            End Get
            Set(v As [Nullable](Of [Double]))
                SetMeasureValueIfChanged(27892, v)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Space heater and space heater type follow the same pattern with separate keys.
    ''' </summary>
    Public Class IfcSpaceHeater

        Inherits IfcFlowTerminal

        Public Sub New(row As DataCube.DataModel.Row)
            MyBase.New(row)

        End Sub

        Public Sub New(model As DataCube.DataModel.Model)
            MyBase.New(True)

            Dim table As DataCube.DataModel.Table = model.Tables.Item(498368)
            SetTable(table, False)
        End Sub

        Public Property PredefinedType As [String]
            Get
                Return GetStringValue(85118)
            End Get
            Set(v As [String])
                SetStringValueIfChanged(85118, v)
            End Set
        End Property
    End Class

    Public Class IfcSpaceHeaterType

        Inherits IfcFlowTerminalType

        Public Sub New(row As DataCube.DataModel.Row)
            MyBase.New(row)

        End Sub

        Public Sub New(model As DataCube.DataModel.Model)
            MyBase.New(True)

            Dim table As DataCube.DataModel.Table = model.Tables.Item(498410)
            SetTable(table, False)
        End Sub

        Public Property PredefinedType As [String]
            Get
                Return GetStringValue(85190)
            End Get
            Set(v As [String])
                SetStringValueIfChanged(85190, v)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Does not derive from IfcSpatialElement, so it declares its own LongName with key 52364
    ''' instead of 52420. A long name set on a space and one set on its type are therefore stored
    ''' under different keys.
    ''' </summary>
    Public Class IfcSpaceType

        Inherits IfcSpatialStructureElementType

        Public Sub New(row As DataCube.DataModel.Row)
            MyBase.New(row)

        End Sub

        Public Sub New(model As DataCube.DataModel.Model)
            MyBase.New(True)

            Dim table As DataCube.DataModel.Table = model.Tables.Item(487354)
            SetTable(table, False)
        End Sub

        Public Property PredefinedType As [String]
            Get
                Return GetStringValue(85270)
            End Get
            Set(v As [String])
                SetStringValueIfChanged(85270, v)
            End Set
        End Property

        Public Property LongName As [String]
            Get
                Return GetStringValue(52364)
            End Get
            Set(v As [String])
                SetStringValueIfChanged(52364, v)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Shared base of IfcSpace, reached through IfcSpatialStructureElement, and of IfcSpatialZone,
    ''' reached directly.
    ''' </summary>
    Public MustInherit Class IfcSpatialElement

        Inherits IfcProduct

        Protected Sub New(row As DataCube.DataModel.Row)
            MyBase.New(row)

        End Sub

        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub

        ''' <summary>
        ''' Both IfcSpace and IfcSpatialZone inherit this property, so both read and write LongName
        ''' through this one key.
        ''' </summary>
        Public Property LongName As [String]
            Get
                Return GetStringValue(52420)
            End Get
            Set(v As [String])
                SetStringValueIfChanged(52420, v)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Shared base of IfcSpaceType, reached through IfcSpatialStructureElementType, and of
    ''' IfcSpatialZoneType. Both inherit ElementType with this key.
    ''' </summary>
    Public MustInherit Class IfcSpatialElementType

        Inherits IfcTypeProduct

        Protected Sub New(row As DataCube.DataModel.Row)
            MyBase.New(row)

        End Sub

        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub

        Public Property ElementType As [String]
            Get
                Return GetStringValue(27592)
            End Get
            Set(v As [String])
                SetStringValueIfChanged(27592, v)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Adds CompositionType, which IfcSpace inherits. IfcSpatialZone skips this class, so it does
    ''' not get this property.
    ''' </summary>
    Public MustInherit Class IfcSpatialStructureElement

        Inherits IfcSpatialElement

        Protected Sub New(row As DataCube.DataModel.Row)
            MyBase.New(row)

        End Sub

        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub

        Public Property CompositionType As [String]
            Get
                Return GetStringValue(10538)
            End Get
            Set(v As [String])
                SetStringValueIfChanged(10538, v)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Declares no properties. It only passes both constructors through between
    ''' IfcSpatialElementType and IfcSpaceType.
    ''' </summary>
    Public MustInherit Class IfcSpatialStructureElementType

        Inherits IfcSpatialElementType

        Protected Sub New(row As DataCube.DataModel.Row)
            MyBase.New(row)

        End Sub

        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub
    End Class

    ''' <summary>
    ''' Derives directly from IfcSpatialElement, so it has LongName but no CompositionType.
    ''' </summary>
    Public Class IfcSpatialZone

        Inherits IfcSpatialElement

        Public Sub New(row As DataCube.DataModel.Row)
            MyBase.New(row)

        End Sub

        Public Sub New(model As DataCube.DataModel.Model)
            MyBase.New(True)

            Dim table As DataCube.DataModel.Table = model.Tables.Item(487392)
            SetTable(table, False)
        End Sub

        Public Property PredefinedType As [String]
            Get
                Return GetStringValue(85338)
            End Get
            Set(v As [String])
                SetStringValueIfChanged(85338, v)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Like IfcSpaceType, it sits outside the IfcSpatialElement branch and declares its own
    ''' LongName.
    ''' </summary>
    Public Class IfcSpatialZoneType

        Inherits IfcSpatialElementType

        Public Sub New(row As DataCube.DataModel.Row)
            MyBase.New(row)

        End Sub

        Public Sub New(model As DataCube.DataModel.Model)
            MyBase.New(True)

            Dim table As DataCube.DataModel.Table = model.Tables.Item(487434)
            SetTable(table, False)
        End Sub

        Public Property PredefinedType As [String]
            Get
                Return GetStringValue(85410)
            End Get
            Set(v As [String])
                SetStringValueIfChanged(85410, v)
            End Set
        End Property

        ''' <summary>
        ''' Key 52486 is separate from the LongName keys used by IfcSpatialElement and IfcSpaceType,
        ''' so the zone type's long name is stored apart from both.
        ''' </summary>
        Public Property LongName As [String]
            Get
                Return GetStringValue(52486)
            End Get
            Set(v As [String])
                SetStringValueIfChanged(52486, v)
            End Set
        End Property
    End Class
End Namespace
