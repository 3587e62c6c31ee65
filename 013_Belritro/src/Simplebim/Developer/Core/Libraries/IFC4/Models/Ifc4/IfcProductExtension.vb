' Wraps rows of the data cube model as typed IFC4 entity objects, one class per entity table, with
' each property reading or writing one attribute through base-class accessors keyed by
' AttributeCode. A wrapper is built either around an existing Row, or for a Model, where the
' Boolean base constructor runs with True and SetTable then binds the object to the table whose
' key is the text of an IfcTable member. Reference attributes are stored as rows: getters turn
' them back into wrappers through Factory.GetWrapper, and setters unwrap each wrapper to its Row
' before storing. Scalar setters go through the base SetStringValueIfChanged and
' SetMeasureValueIfChanged methods. Each class adds only its own attributes; everything else comes
' from the inherited chain.
Option Explicit On


Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    '------------------------------------------------------------
    ' Class IfcTypeProduct
    '------------------------------------------------------------
    Public Class IfcTypeProduct : Inherits IfcTypeObject
#Region "Constructors"
        ''' <summary>
        ''' Wraps a row that already exists, so every property reads and writes that row's attribute
        ''' values.
        ''' </summary>
        Sub New(row As Row)
            MyBase.New(row)
        End Sub
        ''' <summary>
        ''' Lets subclasses skip row binding and pass the flag straight to IfcTypeObject, then bind
        ''' their own table as the Model constructors below do.
        ''' </summary>
        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub
        ''' <summary>
        ''' Calls the Boolean base constructor with True instead of binding a row, then attaches the
        ''' wrapper to this entity's table in the given model.
        ''' </summary>
        Sub New(model As Model)
            MyBase.New(True)
            ' The table is looked up by the enum member's name, so IFCTYPEPRODUCT must match the
            ' key used in model.Tables exactly.
            Dim table As Table = model.Tables(IfcTable.IFCTYPEPRODUCT.ToString())
            SetTable(table, False)
        End Sub
#End Region

        ''' <summary>
        ''' The getter builds a fresh list on every call, so adding to or removing from the returned
        ''' list does not change the model; assign the edited list back through the setter to store
        ''' it.
        ''' </summary>
        Public Property RepresentationMaps As List(Of IfcRepresentationMap)
            Get
                Dim list As New List(Of IfcRepresentationMap)
                Dim rowList As List(Of Row)
                Dim wrapper As Ifc4Base

                rowList = GetReferencedRowList(AttributeCode.REPRESENTATION_MAPS)
                ' A Nothing or empty row list gives an empty list, so callers never receive
                ' Nothing from this getter.
                If rowList IsNot Nothing AndAlso rowList.Count > 0 Then
                    For Each row As Row In rowList
                        wrapper = Factory.GetWrapper(row)
                        ' Rows whose wrapper is Nothing or is not an IfcRepresentationMap are
                        ' skipped without error, so the result can be shorter than the stored
                        ' reference list; three referenced rows with one wrapping to another type
                        ' yield two items.
                        If wrapper IsNot Nothing AndAlso TypeOf wrapper Is IfcRepresentationMap Then
                            list.Add(wrapper)
                        End If
                    Next
                End If

                Return list
            End Get
            Set(value As List(Of IfcRepresentationMap))
                ' Replaces the whole reference list with the rows of the given wrappers, in list
                ' order. The value must not be Nothing, because For Each over Nothing throws; an
                ' empty list stores an empty row list.
                Dim rowList As New List(Of Row)
                For Each wrapper As IfcRepresentationMap In value
                    rowList.Add(wrapper.Row)
                Next
                SetReferencedRowList(AttributeCode.REPRESENTATION_MAPS, rowList)
            End Set
        End Property

        ''' <summary>
        ''' Plain string attribute, read and written with no checks in this class.
        ''' </summary>
        Public Property Tag As String
            Get
                Return GetStringValue(AttributeCode.TAG)
            End Get
            Set(value As String)
                SetStringValueIfChanged(AttributeCode.TAG, value)
            End Set
        End Property

    End Class

    '------------------------------------------------------------
    ' Class IfcTypeResource
    '------------------------------------------------------------
    Public MustInherit Class IfcTypeResource : Inherits IfcTypeObject
#Region "Constructors"
        ''' <summary>
        ''' Both constructors are Protected and the class is MustInherit, and there is no Model
        ''' constructor, so instances exist only through subclasses.
        ''' </summary>
        Protected Sub New(row As Row)
            MyBase.New(row)
        End Sub
        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub
#End Region

        ''' <summary>
        ''' Identification, LongDescription and ResourceType are independent string attributes of
        ''' the same row that share the same get and set pattern.
        ''' </summary>
        Public Property Identification As String
            Get
                Return GetStringValue(AttributeCode.IDENTIFICATION)
            End Get
            Set(value As String)
                SetStringValueIfChanged(AttributeCode.IDENTIFICATION, value)
            End Set
        End Property

        Public Property LongDescription As String
            Get
                Return GetStringValue(AttributeCode.LONG_DESCRIPTION)
            End Get
            Set(value As String)
                SetStringValueIfChanged(AttributeCode.LONG_DESCRIPTION, value)
            End Set
        End Property

        Public Property ResourceType As String
            Get
                Return GetStringValue(AttributeCode.RESOURCE_TYPE)
            End Get
            Set(value As String)
                SetStringValueIfChanged(AttributeCode.RESOURCE_TYPE, value)
            End Set
        End Property

    End Class

    '------------------------------------------------------------
    ' Class IfcUnitaryControlElement
    '------------------------------------------------------------
    Public Class IfcUnitaryControlElement : Inherits IfcDistributionControlElement
#Region "Constructors"
        Sub New(row As Row)
            MyBase.New(row)
        End Sub
        ''' <summary>
        ''' Same Model pattern as IfcTypeProduct, bound to the IFCUNITARYCONTROLELEMENT table.
        ''' </summary>
        Sub New(model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables(IfcTable.IFCUNITARYCONTROLELEMENT.ToString())
            SetTable(table, False)
        End Sub
#End Region

        ''' <summary>
        ''' The predefined type is kept as a string rather than an enum, so this class does not
        ''' check that a value is one the schema allows.
        ''' </summary>
        Public Property PredefinedType As String
            Get
                Return GetStringValue(AttributeCode.PREDEFINED_TYPE)
            End Get
            Set(value As String)
                SetStringValueIfChanged(AttributeCode.PREDEFINED_TYPE, value)
            End Set
        End Property

    End Class

    '------------------------------------------------------------
    ' Class IfcUnitaryControlElementType
    '------------------------------------------------------------
    Public Class IfcUnitaryControlElementType : Inherits IfcDistributionControlElementType
#Region "Constructors"
        Sub New(row As Row)
            MyBase.New(row)
        End Sub
        ''' <summary>
        ''' Same Model pattern, bound to the IFCUNITARYCONTROLELEMENTTYPE table.
        ''' </summary>
        Sub New(model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables(IfcTable.IFCUNITARYCONTROLELEMENTTYPE.ToString())
            SetTable(table, False)
        End Sub
#End Region

        Public Property PredefinedType As String
            Get
                Return GetStringValue(AttributeCode.PREDEFINED_TYPE)
            End Get
            Set(value As String)
                SetStringValueIfChanged(AttributeCode.PREDEFINED_TYPE, value)
            End Set
        End Property

    End Class

    '------------------------------------------------------------
    ' Class IfcUnitaryEquipment
    '------------------------------------------------------------
    Public Class IfcUnitaryEquipment : Inherits IfcEnergyConversionDevice
#Region "Constructors"
        Sub New(row As Row)
            MyBase.New(row)
        End Sub
        ''' <summary>
        ''' Same Model pattern, bound to the IFCUNITARYEQUIPMENT table.
        ''' </summary>
        Sub New(model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables(IfcTable.IFCUNITARYEQUIPMENT.ToString())
            SetTable(table, False)
        End Sub
#End Region

        Public Property PredefinedType As String
            Get
                Return GetStringValue(AttributeCode.PREDEFINED_TYPE)
            End Get
            Set(value As String)
                SetStringValueIfChanged(AttributeCode.PREDEFINED_TYPE, value)
            End Set
        End Property

    End Class

    '------------------------------------------------------------
    ' Class IfcUnitaryEquipmentType
    '------------------------------------------------------------
    Public Class IfcUnitaryEquipmentType : Inherits IfcEnergyConversionDeviceType
#Region "Constructors"
        Sub New(row As Row)
            MyBase.New(row)
        End Sub
        ''' <summary>
        ''' Same Model pattern, bound to the IFCUNITARYEQUIPMENTTYPE table.
        ''' </summary>
        Sub New(model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables(IfcTable.IFCUNITARYEQUIPMENTTYPE.ToString())
            SetTable(table, False)
        End Sub
#End Region

        Public Property PredefinedType As String
            Get
                Return GetStringValue(AttributeCode.PREDEFINED_TYPE)
            End Get
            Set(value As String)
                SetStringValueIfChanged(AttributeCode.PREDEFINED_TYPE, value)
            End Set
        End Property

    End Class

    '------------------------------------------------------------
    ' Class IfcUnitAssignment
    '------------------------------------------------------------
    Public Class IfcUnitAssignment : Inherits Ifc4Base
#Region "Constructors"
        Sub New(row As Row)
            MyBase.New(row)
        End Sub
        ''' <summary>
        ''' There is no explicit MyBase.New call here, so Visual Basic runs Ifc4Base's parameterless
        ''' constructor before SetTable, unlike the other Model constructors, which pass True.
        ''' </summary>
        Sub New(model As Model)
            Dim table As Table = model.Tables(IfcTable.IFCUNITASSIGNMENT.ToString())
            SetTable(table, False)
        End Sub
#End Region

        ''' <summary>
        ''' The element type is Ifc4Base, so any referenced row that wraps to some object is
        ''' accepted; only rows for which the factory returns Nothing are dropped.
        ''' </summary>
        Public Property Units As List(Of Ifc4Base)
            Get
                Dim list As New List(Of Ifc4Base)
                Dim rowList As List(Of Row)
                Dim wrapper As Ifc4Base

                rowList = GetReferencedRowList(AttributeCode.UNITS)
                If rowList IsNot Nothing AndAlso rowList.Count > 0 Then
                    For Each row As Row In rowList
                        wrapper = Factory.GetWrapper(row)
                        ' The TypeOf test holds for every non-Nothing wrapper here, so in practice
                        ' this line filters only on Nothing.
                        If wrapper IsNot Nothing AndAlso TypeOf wrapper Is Ifc4Base Then
                            list.Add(wrapper)
                        End If
                    Next
                End If

                Return list
            End Get
            Set(value As List(Of Ifc4Base))
                ' Overwrites the full unit list with the given wrappers' rows in order; value must
                ' not be Nothing.
                Dim rowList As New List(Of Row)
                For Each wrapper As Ifc4Base In value
                    rowList.Add(wrapper.Row)
                Next
                SetReferencedRowList(AttributeCode.UNITS, rowList)
            End Set
        End Property

    End Class

    '------------------------------------------------------------
    ' Class IfcUShapeProfileDef
    '------------------------------------------------------------
    Public Class IfcUShapeProfileDef : Inherits IfcParameterizedProfileDef
#Region "Constructors"
        Sub New(row As Row)
            MyBase.New(row)
        End Sub
        Sub New(model As Model)
            ' Same Model pattern, bound to the IFCUSHAPEPROFILEDEF table.
            MyBase.New(True)
            Dim table As Table = model.Tables(IfcTable.IFCUSHAPEPROFILEDEF.ToString())
            SetTable(table, False)
        End Sub
#End Region

        ''' <summary>
        ''' The profile dimensions are nullable Doubles, each read with GetMeasureValue and written
        ''' with SetMeasureValueIfChanged under its own attribute code.
        ''' </summary>
        Public Property Depth As Double?
            Get
                Return GetMeasureValue(AttributeCode.DEPTH)
            End Get
            Set(value As Double?)
                SetMeasureValueIfChanged(AttributeCode.DEPTH, value)
            End Set
        End Property

        Public Property FlangeWidth As Double?
            Get
                Return GetMeasureValue(AttributeCode.FLANGE_WIDTH)
            End Get
            Set(value As Double?)
                SetMeasureValueIfChanged(AttributeCode.FLANGE_WIDTH, value)
            End Set
        End Property

        Public Property WebThickness As Double?
            Get
                Return GetMeasureValue(AttributeCode.WEB_THICKNESS)
            End Get
            Set(value As Double?)
                SetMeasureValueIfChanged(AttributeCode.WEB_THICKNESS, value)
            End Set
        End Property

        Public Property FlangeThickness As Double?
            Get
                Return GetMeasureValue(AttributeCode.FLANGE_THICKNESS)
            End Get
            Set(value As Double?)
                SetMeasureValueIfChanged(AttributeCode.FLANGE_THICKNESS, value)
            End Set
        End Property

        Public Property FilletRadius As Double?
            Get
                Return GetMeasureValue(AttributeCode.FILLET_RADIUS)
            End Get
            Set(value As Double?)
                SetMeasureValueIfChanged(AttributeCode.FILLET_RADIUS, value)
            End Set
        End Property

        Public Property EdgeRadius As Double?
            Get
                Return GetMeasureValue(AttributeCode.EDGE_RADIUS)
            End Get
            Set(value As Double?)
                SetMeasureValueIfChanged(AttributeCode.EDGE_RADIUS, value)
            End Set
        End Property

        ''' <summary>
        ''' Stored through the same measure accessors as the lengths above, with no conversion
        ''' applied in this class.
        ''' </summary>
        Public Property FlangeSlope As Double?
            Get
                Return GetMeasureValue(AttributeCode.FLANGE_SLOPE)
            End Get
            Set(value As Double?)
                SetMeasureValueIfChanged(AttributeCode.FLANGE_SLOPE, value)
            End Set
        End Property

    End Class

    '------------------------------------------------------------
    ' Class IfcValve
    '------------------------------------------------------------
    Public Class IfcValve : Inherits IfcFlowController
#Region "Constructors"
        Sub New(row As Row)
            MyBase.New(row)
        End Sub
        ''' <summary>
        ''' Same Model pattern, bound to the IFCVALVE table.
        ''' </summary>
        Sub New(model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables(IfcTable.IFCVALVE.ToString())
            SetTable(table, False)
        End Sub
#End Region

        Public Property PredefinedType As String
            Get
                Return GetStringValue(AttributeCode.PREDEFINED_TYPE)
            End Get
            Set(value As String)
                SetStringValueIfChanged(AttributeCode.PREDEFINED_TYPE, value)
            End Set
        End Property

    End Class

    '------------------------------------------------------------
    ' Class IfcValveType
    '------------------------------------------------------------
    Public Class IfcValveType : Inherits IfcFlowControllerType
#Region "Constructors"
        Sub New(row As Row)
            MyBase.New(row)
        End Sub
        ''' <summary>
        ''' Same Model pattern, bound to the IFCVALVETYPE table.
        ''' </summary>
        Sub New(model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables(IfcTable.IFCVALVETYPE.ToString())
            SetTable(table, False)
        End Sub
#End Region

        Public Property PredefinedType As String
            Get
                Return GetStringValue(AttributeCode.PREDEFINED_TYPE)
            End Get
            Set(value As String)
                SetStringValueIfChanged(AttributeCode.PREDEFINED_TYPE, value)
            End Set
        End Property

    End Class

    '------------------------------------------------------------
    ' Class IfcVector
    '------------------------------------------------------------
    Public Class IfcVector : Inherits IfcGeometricRepresentationItem
#Region "Constructors"
        Sub New(row As Row)
            MyBase.New(row)
        End Sub
        Sub New(model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables(IfcTable.IFCVECTOR.ToString())
            SetTable(table, False)
        End Sub
#End Region

        ''' <summary>
        ''' A single reference rather than a list; it resolves the stored row to a wrapper and
        ''' narrows it to IfcDirection.
        ''' </summary>
        Public Property Orientation As IfcDirection
            Get
                ' TryCast gives Nothing both when the factory returns no wrapper and when the
                ' referenced row wraps to some other type, so callers must check for Nothing.
                Return TryCast(Factory.GetWrapper(GetReferencedRow(AttributeCode.ORIENTATION)), IfcDirection)
            End Get
            Set(value As IfcDirection)
                ' Reads value.Row, so value must not be Nothing. This setter stores the row
                ' through SetReferencedRow directly, without an IfChanged variant.
                SetReferencedRow(AttributeCode.ORIENTATION, value.Row)
            End Set
        End Property

        ''' <summary>
        ''' Nullable measure, read and written through the same accessors as the profile dimensions.
        ''' </summary>
        Public Property Magnitude As Double?
            Get
                Return GetMeasureValue(AttributeCode.MAGNITUDE)
            End Get
            Set(value As Double?)
                SetMeasureValueIfChanged(AttributeCode.MAGNITUDE, value)
            End Set
        End Property

    End Class

    '------------------------------------------------------------
    ' Class IfcVertex
    '------------------------------------------------------------
    Public Class IfcVertex : Inherits IfcTopologicalRepresentationItem
#Region "Constructors"
        ''' <summary>
        ''' Declares no attributes of its own; only the three constructors are defined.
        ''' </summary>
        Sub New(row As Row)
            MyBase.New(row)
        End Sub
        ''' <summary>
        ''' Lets subclasses reach the Boolean base constructor and then bind their own tables.
        ''' </summary>
        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub
        ''' <summary>
        ''' Same Model pattern, bound to the IFCVERTEX table.
        ''' </summary>
        Sub New(model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables(IfcTable.IFCVERTEX.ToString())
            SetTable(table, False)
        End Sub
#End Region

    End Class

End Namespace
