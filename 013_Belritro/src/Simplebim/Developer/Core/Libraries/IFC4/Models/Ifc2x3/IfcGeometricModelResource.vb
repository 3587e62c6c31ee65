' Wraps rows of a tabular data model as typed geometry, building, cable-type and calendar-date
' entities, so callers use properties instead of raw attribute access. Each concrete class is
' built either around an existing Row or, from a Model, around the table looked up by its
' table-name constant. Properties then read and write the wrapped row through base-class helpers
' keyed by attribute-name constants. Reference attributes go from row to object through
' Factory.GetWrapper with a type check, and back by storing the referenced wrapper's Row. Abstract
' classes only pass both constructor forms up the inheritance chain.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.DC.Names
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    ''' <summary>
    ''' Wraps a row whose one attribute shown here is a reference to a corner point.
    ''' </summary>
    Public Class IfcBoundingBox
        Inherits IfcGeometricRepresentationItem

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)
            ' The table is fetched by its name constant and handed to SetTable, so a wrapper made
            ' this way is tied to that model's table for later property access; every concrete
            ' class below with a model constructor repeats this pattern.
            Dim table As Table = model.Tables.Item(TABLE_IFC_BOUNDING_BOX)
            SetTable(table, False)
        End Sub

        Public Overloads Property Corner As IfcCartesianPoint
            Get
                ' The referenced row is turned into a wrapper by the factory, and the result is
                ' checked before use because the code handles both Nothing and a wrapper of
                ' another type.
                Dim w = Factory.GetWrapper(GetReferencedRow(ATTRIB_CORNER))
                ' The TypeOf guard keeps DirectCast from throwing: a referenced row whose wrapper
                ' is not a point makes the getter return Nothing, the same as an empty reference.
                If w IsNot Nothing AndAlso TypeOf (w) Is IfcCartesianPoint Then
                    Return DirectCast(w, IfcCartesianPoint)
                End If
                Return Nothing
            End Get
            Set(value As IfcCartesianPoint)
                ' The value must not be Nothing, since its Row is read before the call; what gets
                ' stored is the point's row, not the wrapper object.
                SetReferencedRow(ATTRIB_CORNER, value.Row)
            End Set
        End Property
    End Class

    Public Class IfcBoxedHalfSpace
        Inherits IfcHalfSpaceSolid

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables.Item(TABLE_IFC_BOXED_HALF_SPACE)
            SetTable(table, False)
        End Sub

        Public Overloads Property Enclosure As IfcBoundingBox
            Get
                ' Resolved like Corner: a reference whose wrapper is not a bounding box reads back
                ' as Nothing rather than raising a cast error.
                Dim w = Factory.GetWrapper(GetReferencedRow(ATTRIB_ENCLOSURE))
                If w IsNot Nothing AndAlso TypeOf (w) Is IfcBoundingBox Then
                    Return DirectCast(w, IfcBoundingBox)
                End If
                Return Nothing
            End Get
            Set(value As IfcBoundingBox)
                ' As with Corner, a Nothing value cannot be passed, because its Row is read first.
                SetReferencedRow(ATTRIB_ENCLOSURE, value.Row)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Abstract: the Protected constructors let only subclasses be built, and both are forwarded
    ''' unchanged so a concrete subclass's model constructor can pass True up to the base.
    ''' </summary>
    Public MustInherit Class IfcBSplineCurve
        Inherits IfcBoundedCurve

        Protected Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Protected Sub New(ByVal dummy As Boolean)
            MyBase.New(dummy)
        End Sub

        ''' <summary>
        ''' Typed as Integer? to match the nullable helper result and argument; no range check on
        ''' the degree is made in this class.
        ''' </summary>
        Public Overloads Property Degree As Integer?
            Get
                Return GetIntegerValue(ATTRIB_DEGREE)
            End Get
            Set(value As Integer?)
                SetIntegerValueIfChanged(ATTRIB_DEGREE, value)
            End Set
        End Property

        Public Overloads Property ControlPointsList As List(Of IfcCartesianPoint)
            Get
                ' A new list is built on every read, so adding to or removing from the returned
                ' list changes nothing in the row; a whole list must be assigned through the
                ' setter instead.
                Dim l As New List(Of IfcCartesianPoint)
                Dim nodesCollection As List(Of Row) = GetReferencedRowList(ATTRIB_CONTROL_POINTS_LIST)
                ' A Nothing or empty row list falls through to return the empty list, so callers
                ' never receive Nothing from this getter.
                If nodesCollection IsNot Nothing AndAlso nodesCollection.Count > 0 Then
                    For Each node As Row In nodesCollection
                        Dim w = Factory.GetWrapper(node)
                        ' Rows whose wrapper is not a point are skipped, not failed on: with four
                        ' stored rows of which one wraps something else, the getter returns three
                        ' points in their stored order.
                        If w IsNot Nothing AndAlso TypeOf (w) Is IfcCartesianPoint Then
                            l.Add(DirectCast(w, IfcCartesianPoint))
                        End If
                    Next
                End If
                Return l
            End Get
            Set(value As List(Of IfcCartesianPoint))
                ' The whole list is replaced in one call, and the order of the passed points is
                ' kept, so item i of the value becomes item i of the stored rows.
                Dim l As New List(Of Row)
                ' The value must not be Nothing or contain Nothing items, since each item's Row is
                ' read; an empty list produces an empty row list.
                For Each ref As IfcCartesianPoint In value
                    l.Add(ref.Row)
                Next
                SetReferencedRowList(ATTRIB_CONTROL_POINTS_LIST, l)
            End Set
        End Property

        ''' <summary>
        ''' Stored as plain text; nothing in this class checks it against a set of allowed forms.
        ''' </summary>
        Public Overloads Property CurveForm As String
            Get
                Return GetStringValue(ATTRIB_CURVE_FORM)
            End Get
            Set(value As String)
                SetStringValueIfChanged(ATTRIB_CURVE_FORM, value)
            End Set
        End Property
    End Class

    Public Class IfcBuilding
        Inherits IfcSpatialStructureElement

        'Overloaded constructor for row-based wrapper.
        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        'Overloaded constructor for template-based wrapper.
        Public Sub New(ByVal model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables.Item(TABLE_IFC_BUILDING)
            SetTable(table, False)
        End Sub

        ''' <summary>
        ''' Resolved like the other single references: a referenced row whose wrapper is not a
        ''' postal address reads as Nothing.
        ''' </summary>
        Public Overloads Property BuildingAddress As IfcPostalAddress
            Get
                Dim w = Factory.GetWrapper(GetReferencedRow(ATTRIB_BUILDING_ADDRESS))
                If w IsNot Nothing AndAlso TypeOf (w) Is IfcPostalAddress Then
                    Return DirectCast(w, IfcPostalAddress)
                End If
                Return Nothing
            End Get
            Set(value As IfcPostalAddress)
                ' The address must not be Nothing, since its Row is read before the reference is
                ' set.
                SetReferencedRow(ATTRIB_BUILDING_ADDRESS, value.Row)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Adds no attributes of its own; it gives the building-element classes below a shared base and
    ''' forwards both constructor forms upward.
    ''' </summary>
    Public MustInherit Class IfcBuildingElement
        Inherits IfcElement

        Protected Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Protected Sub New(ByVal dummy As Boolean)
            MyBase.New(dummy)
        End Sub
    End Class

    ''' <summary>
    ''' Likewise adds nothing but a level in the hierarchy between building elements and their
    ''' parts.
    ''' </summary>
    Public MustInherit Class IfcBuildingElementComponent
        Inherits IfcBuildingElement

        Protected Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Protected Sub New(ByVal dummy As Boolean)
            MyBase.New(dummy)
        End Sub
    End Class


    Public Class IfcBuildingElementPart
        Inherits IfcBuildingElementComponent

        'Overloaded constructor for row-based wrapper.
        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        'Overloaded constructor for template-based wrapper.
        Public Sub New(ByVal model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables.Item(TABLE_IFC_BUILDING_ELEMENT_PART)
            SetTable(table, False)
        End Sub
    End Class


    Public Class IfcBuildingElementProxy
        Inherits IfcBuildingElement

        'Overloaded constructor for row-based wrapper.
        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        'Overloaded constructor for template-based wrapper.
        Public Sub New(ByVal model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables.Item(TABLE_IFC_BUILDING_ELEMENT_PROXY)
            SetTable(table, False)
        End Sub

        ''' <summary>
        ''' Text attribute written without validation here; the PredefinedType properties in the
        ''' type classes below follow the same read and write pattern.
        ''' </summary>
        Public Overloads Property CompositionType As String
            Get
                Return GetStringValue(ATTRIB_COMPOSITION_TYPE)
            End Get
            Set(value As String)
                SetStringValueIfChanged(ATTRIB_COMPOSITION_TYPE, value)
            End Set
        End Property
    End Class


    Public Class IfcBuildingElementProxyType
        Inherits IfcBuildingElementType

        'Overloaded constructor for row-based wrapper.
        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        'Overloaded constructor for template-based wrapper.
        Public Sub New(ByVal model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables.Item(TABLE_IFC_BUILDING_ELEMENT_PROXY_TYPE)
            SetTable(table, False)
        End Sub

        Public Overloads Property PredefinedType As String
            Get
                Return GetStringValue(ATTRIB_PREDEFINED_TYPE)
            End Get
            Set(value As String)
                SetStringValueIfChanged(ATTRIB_PREDEFINED_TYPE, value)
            End Set
        End Property
    End Class


    ''' <summary>
    ''' Abstract intermediate type with no attributes; its Protected constructors let the proxy type
    ''' above be built through either form.
    ''' </summary>
    Public MustInherit Class IfcBuildingElementType
        Inherits IfcElementType
        'Overloaded constructor for row-based wrapper.
        Protected Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        'Overloaded constructor for template-based wrapper.
        Protected Sub New(ByVal dummy As Boolean)
            MyBase.New(dummy)
        End Sub
    End Class


    Public Class IfcBuildingStorey
        Inherits IfcSpatialStructureElement
        'Overloaded constructor for row-based wrapper.
        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        'Overloaded constructor for template-based wrapper.
        Public Sub New(ByVal model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables.Item(TABLE_IFC_BUILDING_STOREY)
            SetTable(table, False)
        End Sub
    End Class


    Public Class IfcCableCarrierFittingType
        Inherits IfcFlowFittingType

        'Overloaded constructor for row-based wrapper.
        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        'Overloaded constructor for template-based wrapper.
        Public Sub New(ByVal model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables.Item(TABLE_IFC_CABLE_CARRIER_FITTING_TYPE)
            SetTable(table, False)
        End Sub

        Public Overloads Property PredefinedType As String
            Get
                Return GetStringValue(ATTRIB_PREDEFINED_TYPE)
            End Get
            Set(value As String)
                SetStringValueIfChanged(ATTRIB_PREDEFINED_TYPE, value)
            End Set
        End Property
    End Class


    Public Class IfcCableCarrierSegmentType
        Inherits IfcFlowSegmentType

        'Overloaded constructor for row-based wrapper.
        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        'Overloaded constructor for template-based wrapper.
        Public Sub New(ByVal model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables.Item(TABLE_IFC_CABLE_CARRIER_SEGMENT_TYPE)
            SetTable(table, False)
        End Sub

        Public Overloads Property PredefinedType As String
            Get
                Return GetStringValue(ATTRIB_PREDEFINED_TYPE)
            End Get
            Set(value As String)
                SetStringValueIfChanged(ATTRIB_PREDEFINED_TYPE, value)
            End Set
        End Property
    End Class


    Public Class IfcCableSegmentType
        Inherits IfcFlowSegmentType

        'Overloaded constructor for row-based wrapper.
        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        'Overloaded constructor for template-based wrapper.
        Public Sub New(ByVal model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables.Item(TABLE_IFC_CABLE_SEGMENT_TYPE)
            SetTable(table, False)
        End Sub

        Public Overloads Property PredefinedType As String
            Get
                Return GetStringValue(ATTRIB_PREDEFINED_TYPE)
            End Get
            Set(value As String)
                SetStringValueIfChanged(ATTRIB_PREDEFINED_TYPE, value)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Unlike the other concrete classes here, it derives directly from Ifc2x3Base.
    ''' </summary>
    Public Class IfcCalendarDate
        Inherits Ifc2x3Base

        'Overloaded constructor for row-based wrapper.
        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        'Overloaded constructor for template-based wrapper.
        Public Sub New(ByVal model As Model)
            ' The base is called with no argument here, whereas the other model constructors pass
            ' True; the table is then bound the same way.
            MyBase.New()
            Dim table As Table = model.Tables.Item(TABLE_IFC_CALENDAR_DATE)
            SetTable(table, False)
        End Sub

        ''' <summary>
        ''' Day, month and year are three separate nullable integers; nothing in this class ties
        ''' them together, so a day of 31 with a month of 2 is written as given.
        ''' </summary>
        Public Overloads Property DayComponent As Integer?
            Get
                Return GetIntegerValue(ATTRIB_DAY_COMPONENT)
            End Get
            Set(value As Integer?)
                SetIntegerValueIfChanged(ATTRIB_DAY_COMPONENT, value)
            End Set
        End Property

        Public Overloads Property MonthComponent As Integer?
            Get
                Return GetIntegerValue(ATTRIB_MONTH_COMPONENT)
            End Get
            Set(value As Integer?)
                SetIntegerValueIfChanged(ATTRIB_MONTH_COMPONENT, value)
            End Set
        End Property

        Public Overloads Property YearComponent As Integer?
            Get
                Return GetIntegerValue(ATTRIB_YEAR_COMPONENT)
            End Get
            Set(value As Integer?)
                SetIntegerValueIfChanged(ATTRIB_YEAR_COMPONENT, value)
            End Set
        End Property
    End Class
End Namespace


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    ''' <summary>
    ''' The namespace is reopened here for the point type that Corner and ControlPointsList resolve
    ''' to.
    ''' </summary>
    Public Class IfcCartesianPoint
        Inherits IfcPoint

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables.Item(TABLE_IFC_CARTESIAN_POINT)
            SetTable(table, False)
        End Sub

        ''' <summary>
        ''' Coordinates are read and written as one whole list of doubles through the measure-value
        ''' helpers; the count is not checked here, so a two-item and a three-item list pass the
        ''' same way.
        ''' </summary>
        Public Overloads Property Coordinates As List(Of Double)
            Get
                Return GetMeasureValueList(ATTRIB_COORDINATES)
            End Get
            Set(value As List(Of Double))
                SetMeasureValueList(ATTRIB_COORDINATES, value)
            End Set
        End Property
    End Class
End Namespace
