' Wraps rows of the data cube's tables as typed IFC entity objects, one class per entity, each
' built either around an existing Row or as a new object tied to a table looked up by name in a
' Model. Scalar properties read and write one column each through the base class's typed getters
' and setters. Reference properties read a referenced Row (or list of Rows) and turn it into a
' typed object with Factory.GetWrapper, discarding anything that is not the expected type. Setters
' go the other way, passing the Row behind each given object to the base class. The Model
' constructors all follow one order: base constructor first, then a table lookup and SetTable.
#Region "Imports"

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Models.Ifc2x3

#End Region

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
#Region "IfcGrid"
''' <summary>
''' Grid holding three separate axis collections, U, V and W, each stored as a list of referenced
''' rows in its own column and read back as IfcGridAxis objects.
''' </summary>
Public Class IfcGrid
    Inherits IfcProduct

    'l "IfcGrid" constructor
#Region "Constructors"

    ''' <summary>
    ''' Wraps a row that already exists; no table lookup happens here.
    ''' </summary>
    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Creates an object for a new IfcGrid: the base constructor runs with True, then the IfcGrid
    ''' table is fetched from the model's Tables by name and passed to SetTable.
    ''' </summary>
    Public Sub New(model As Model)
        MyBase.New(True)
        Dim table As Table = model.Tables.Item(IFC4.Ifc4_TableNames.IfcGrid)
        SetTable(table, False)
    End Sub

#End Region

#Region "Properties"
    'y "UAxes" property
    Public Property UAxes As List(Of IfcGridAxis)
        Get
            ' A new list is built on every read, so adding to or removing from the returned list
            ' changes nothing stored; to change the axes, assign a whole list back to the
            ' property.
            Dim result As New List(Of IfcGridAxis)()
            Dim refRowList = Me.GetReferencedRowList(Ifc4_Columns.IfcGrid.UAxes)
            ' A missing or empty reference list gives an empty list, never Nothing.
            If Not refRowList Is Nothing AndAlso refRowList.Count > 0 Then
                For Each refRow In refRowList
                    Dim item = Factory.GetWrapper([refRow])
                    ' Rows whose wrapper is Nothing or not an IfcGridAxis are skipped, so the
                    ' result can be shorter than the stored list; for example three referenced
                    ' rows, one wrapping some other type, give two axes.
                    If Not item Is Nothing AndAlso TypeOf item Is IfcGridAxis Then
                        result.Add(DirectCast(item, IfcGridAxis))
                    End If
                Next
            End If
            Return result
        End Get
        Set(value As List(Of IfcGridAxis))
            ' The setter replaces the stored list with the rows of the given axes in the same
            ' order; value must not be Nothing, because For Each over Nothing throws, and an empty
            ' list stores an empty row list.
            Dim refRowList As New List(Of Row)
            For Each v In value
                refRowList.Add(v.Row)
            Next
            Me.SetReferencedRowList(Ifc4_Columns.IfcGrid.UAxes, refRowList)
        End Set
    End Property
    'y "VAxes" property
    Public Property VAxes As List(Of IfcGridAxis)
        Get
            Dim result As New List(Of IfcGridAxis)()
            ' Same read pattern as UAxes, against the VAxes column: fresh list each call, non-axis
            ' rows dropped.
            Dim refRowList = Me.GetReferencedRowList(Ifc4_Columns.IfcGrid.VAxes)
            If Not refRowList Is Nothing AndAlso refRowList.Count > 0 Then
                For Each refRow In refRowList
                    Dim item = Factory.GetWrapper([refRow])
                    If Not item Is Nothing AndAlso TypeOf item Is IfcGridAxis Then
                        result.Add(DirectCast(item, IfcGridAxis))
                    End If
                Next
            End If
            Return result
        End Get
        Set(value As List(Of IfcGridAxis))
            ' Replaces the whole VAxes reference list; order of the given list is kept.
            Dim refRowList As New List(Of Row)
            For Each v In value
                refRowList.Add(v.Row)
            Next
            Me.SetReferencedRowList(Ifc4_Columns.IfcGrid.VAxes, refRowList)
        End Set
    End Property
    'y "WAxes" property
    Public Property WAxes As List(Of IfcGridAxis)
        Get
            Dim result As New List(Of IfcGridAxis)()
            ' Same read pattern against the WAxes column.
            Dim refRowList = Me.GetReferencedRowList(Ifc4_Columns.IfcGrid.WAxes)
            If Not refRowList Is Nothing AndAlso refRowList.Count > 0 Then
                For Each refRow In refRowList
                    Dim item = Factory.GetWrapper([refRow])
                    If Not item Is Nothing AndAlso TypeOf item Is IfcGridAxis Then
                        result.Add(DirectCast(item, IfcGridAxis))
                    End If
                Next
            End If
            Return result
        End Get
        Set(value As List(Of IfcGridAxis))
            ' Replaces the whole WAxes reference list; value must not be Nothing.
            Dim refRowList As New List(Of Row)
            For Each v In value
                refRowList.Add(v.Row)
            Next
            Me.SetReferencedRowList(Ifc4_Columns.IfcGrid.WAxes, refRowList)
        End Set
    End Property
#End Region

End Class
#End Region

#Region "IfcGridAxis"
''' <summary>
''' Single grid axis with a tag, a curve reference and a nullable sense flag; unlike the other
''' classes here it derives from Ifc2x3Base.
''' </summary>
Public Class IfcGridAxis
    Inherits Ifc2x3Base

    'l "IfcGridAxis" constructor
#Region "Constructors"

    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Its model constructor calls the parameterless base constructor rather than New(True), then
    ''' fetches and sets the IfcGridAxis table.
    ''' </summary>
    Public Sub New(model As Model)
        MyBase.New()
        Dim table As Table = model.Tables.Item(IFC4.Ifc4_TableNames.IfcGridAxis)
        SetTable(table, False)
    End Sub

#End Region

#Region "Properties"
    'p "AxisTag" property
    Public Property AxisTag As String
        Get
            Return Me.GetStringValue(DataCube.DataModel.Ifc4_Columns.IfcGridAxis.AxisTag)
        End Get
        Set(value As String)
            Me.SetStringValueIfChanged(DataCube.DataModel.Ifc4_Columns.IfcGridAxis.AxisTag, value)
        End Set
    End Property
    'y "AxisCurve" property
    Public Property AxisCurve As IfcCurve
        Get
            ' The curve comes from the referenced row in the AxisCurve column, wrapped through the
            ' factory.
            Dim row = Me.GetReferencedRow(DataCube.DataModel.Ifc4_Columns.IfcGridAxis.AxisCurve)
            Dim item = Factory.GetWrapper(row)
            ' Returns Nothing when there is no wrapper or the wrapper is not an IfcCurve, so
            ' callers must check before use.
            If Not item Is Nothing AndAlso TypeOf item Is IfcCurve Then
                Return DirectCast(item, IfcCurve)
            Else
                Return Nothing
            End If
        End Get
        Set(value As IfcCurve)
            ' Reads value.Row, so assigning Nothing throws; this setter can only point the column
            ' at an existing curve's row.
            Me.SetReferencedRow(DataCube.DataModel.Ifc4_Columns.IfcGridAxis.AxisCurve, value.Row)
        End Set
    End Property
    'p "SameSense" property
    Public Property SameSense As Boolean?
        Get
            ' Boolean? lets the flag carry Nothing as well as True or False, in both the getter
            ' and the setter.
            Return Me.GetBooleanValue(DataCube.DataModel.Ifc4_Columns.IfcGridAxis.SameSense)
        End Get
        Set(value As Boolean?)
            Me.SetBooleanValueIfChanged(DataCube.DataModel.Ifc4_Columns.IfcGridAxis.SameSense, value)
        End Set
    End Property
#End Region

End Class
#End Region

#Region "IfcGridPlacement"
''' <summary>
''' Placement given by two references, location and reference direction, both to
''' IfcVirtualGridIntersection rows in separate columns.
''' </summary>
Public Class IfcGridPlacement
    Inherits IfcObjectPlacement

    'l "IfcGridPlacement" constructor
#Region "Constructors"

    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As Model)
        MyBase.New(True)
        Dim table As Table = model.Tables.Item(IFC4.Ifc4_TableNames.IfcGridPlacement)
        SetTable(table, False)
    End Sub

#End Region

#Region "Properties"
    'y "PlacementLocation" property
    Public Property PlacementLocation As IfcVirtualGridIntersection
        Get
            ' Nothing is returned when the referenced row has no wrapper or wraps something other
            ' than an IfcVirtualGridIntersection.
            Dim row = Me.GetReferencedRow(DataCube.DataModel.Ifc4_Columns.IfcGridPlacement.PlacementLocation)
            Dim item = Factory.GetWrapper(row)
            If Not item Is Nothing AndAlso TypeOf item Is IfcVirtualGridIntersection Then
                Return DirectCast(item, IfcVirtualGridIntersection)
            Else
                Return Nothing
            End If
        End Get
        Set(value As IfcVirtualGridIntersection)
            ' value.Row is dereferenced, so Nothing cannot be assigned here.
            Me.SetReferencedRow(DataCube.DataModel.Ifc4_Columns.IfcGridPlacement.PlacementLocation, value.Row)
        End Set
    End Property
    'y "PlacementRefDirection" property
    Public Property PlacementRefDirection As IfcVirtualGridIntersection
        Get
            ' Same type check as PlacementLocation, against the PlacementRefDirection column.
            Dim row = Me.GetReferencedRow(DataCube.DataModel.Ifc4_Columns.IfcGridPlacement.PlacementRefDirection)
            Dim item = Factory.GetWrapper(row)
            If Not item Is Nothing AndAlso TypeOf item Is IfcVirtualGridIntersection Then
                Return DirectCast(item, IfcVirtualGridIntersection)
            Else
                Return Nothing
            End If
        End Get
        Set(value As IfcVirtualGridIntersection)
            ' As with PlacementLocation, the setter needs a non-Nothing object.
            Me.SetReferencedRow(DataCube.DataModel.Ifc4_Columns.IfcGridPlacement.PlacementRefDirection, value.Row)
        End Set
    End Property
#End Region


End Class
#End Region

#Region "IfcGroup"
''' <summary>
''' Group with no properties of its own; it adds only constructors on top of IfcObject.
''' </summary>
Public Class IfcGroup

    Inherits IfcObject

    'l "IfcGroup" constructor
#Region "Constructors"

    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Protected Boolean constructor that just forwards to the base; only derived classes can call
    ''' it, and the model constructors elsewhere in this file call their bases the same way with
    ''' True before choosing their own table.
    ''' </summary>
    Protected Sub New(ByVal dummy As Boolean)
        MyBase.New(dummy)
    End Sub

    Public Sub New(model As Model)
        MyBase.New(True)
        Dim table As Table = model.Tables.Item(IFC4.Ifc4_TableNames.IfcGroup)
        SetTable(table, False)
    End Sub

#End Region

End Class
#End Region

#Region "IfcHalfSpaceSolid"
''' <summary>
''' Half-space solid defined by a referenced surface and a nullable agreement flag.
''' </summary>
Public Class IfcHalfSpaceSolid

    Inherits IfcGeometricRepresentationItem

    'l "IfcHalfSpaceSolid" constructor
#Region "Constructors"

    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Protected forwarding constructor for derived classes, same pattern as in IfcGroup.
    ''' </summary>
    Protected Sub New(ByVal dummy As Boolean)
        MyBase.New(dummy)
    End Sub

    Public Sub New(model As Model)
        MyBase.New(True)
        Dim table As Table = model.Tables.Item(IFC4.Ifc4_TableNames.IfcHalfSpaceSolid)
        SetTable(table, False)
    End Sub

#End Region

#Region "Properties"
    'y "BaseSurface" property
    Public Property BaseSurface As IfcSurface
        Get
            ' The surface is looked up from the BaseSurface column and wrapped through the
            ' factory.
            Dim row = Me.GetReferencedRow(DataCube.DataModel.Ifc4_Columns.IfcHalfSpaceSolid.BaseSurface)
            Dim item = Factory.GetWrapper(row)
            ' Any wrapper that is not an IfcSurface, or none at all, yields Nothing.
            If Not item Is Nothing AndAlso TypeOf item Is IfcSurface Then
                Return DirectCast(item, IfcSurface)
            Else
                Return Nothing
            End If
        End Get
        Set(value As IfcSurface)
            ' Reads value.Row, so a Nothing surface cannot be assigned.
            Me.SetReferencedRow(DataCube.DataModel.Ifc4_Columns.IfcHalfSpaceSolid.BaseSurface, value.Row)
        End Set
    End Property
    'p "AgreementFlag" property
    Public Property AgreementFlag As Boolean?
        Get
            Return Me.GetBooleanValue(DataCube.DataModel.Ifc4_Columns.IfcHalfSpaceSolid.AgreementFlag)
        End Get
        Set(value As Boolean?)
            Me.SetBooleanValueIfChanged(DataCube.DataModel.Ifc4_Columns.IfcHalfSpaceSolid.AgreementFlag, value)
        End Set
    End Property
#End Region

End Class
#End Region

#Region "IfcHeatExchangerType"
''' <summary>
''' Type object whose only own property is PredefinedType, kept in its own table.
''' </summary>
Public Class IfcHeatExchangerType

    Inherits IfcEnergyConversionDeviceType

    'l "IfcHeatExchangerType" constructor
#Region "Constructors"

    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As Model)
        MyBase.New(True)
        Dim table As Table = model.Tables.Item(IFC4.Ifc4_TableNames.IfcHeatExchangerType)
        SetTable(table, False)
    End Sub

#End Region

#Region "Properties"
    'p "PredefinedType" property
    Public Property PredefinedType As String
        Get
            ' The predefined type is read and written as a plain string; this code does not check
            ' it against any list of values.
            Return Me.GetStringValue(DataCube.DataModel.Ifc4_Columns.IfcHeatExchangerType.PredefinedType)
        End Get
        Set(value As String)
            Me.SetStringValueIfChanged(DataCube.DataModel.Ifc4_Columns.IfcHeatExchangerType.PredefinedType, value)
        End Set
    End Property
#End Region

End Class
#End Region

#Region "IfcHumidifierType"
''' <summary>
''' Same shape as IfcHeatExchangerType, with its own table and PredefinedType column.
''' </summary>
Public Class IfcHumidifierType

    Inherits IfcEnergyConversionDeviceType

    'l "IfcHumidifierType" constructor
#Region "Constructors"

    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As Model)
        MyBase.New(True)
        Dim table As Table = model.Tables.Item(IFC4.Ifc4_TableNames.IfcHumidifierType)
        SetTable(table, False)
    End Sub

#End Region

#Region "Properties"
    'p "PredefinedType" property
    Public Property PredefinedType As String
        Get
            Return Me.GetStringValue(DataCube.DataModel.Ifc4_Columns.IfcHumidifierType.PredefinedType)
        End Get
        Set(value As String)
            Me.SetStringValueIfChanged(DataCube.DataModel.Ifc4_Columns.IfcHumidifierType.PredefinedType, value)
        End Set
    End Property
#End Region

End Class
#End Region

#Region "IfcHygroscopicMaterialProperties"
''' <summary>
''' Material property set of five nullable Double values, each mapped to its own column of the
''' IfcHygroscopicMaterialProperties table.
''' </summary>
Public Class IfcHygroscopicMaterialProperties

    Inherits IfcMaterialProperties

    'l "IfcHygroscopicMaterialProperties" constructor
#Region "Constructors"

    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As Model)
        MyBase.New(True)
        Dim table As Table = model.Tables.Item(IFC4.Ifc4_TableNames.IfcHygroscopicMaterialProperties)
        SetTable(table, False)
    End Sub

#End Region

#Region "Properties"
    'p "UpperVaporResistanceFactor" property
    Public Property UpperVaporResistanceFactor As Double?
        Get
            ' Double? lets each of the five values hold Nothing as well as a number, in both the
            ' getter and the setter.
            Return Me.GetDoubleValue(DataCube.DataModel.Ifc4_Columns.IfcHygroscopicMaterialProperties.UpperVaporResistanceFactor)
        End Get
        Set(value As Double?)
            Me.SetDoubleValueIfChanged(DataCube.DataModel.Ifc4_Columns.IfcHygroscopicMaterialProperties.UpperVaporResistanceFactor, value)
        End Set
    End Property
    'p "LowerVaporResistanceFactor" property
    Public Property LowerVaporResistanceFactor As Double?
        Get
            Return Me.GetDoubleValue(DataCube.DataModel.Ifc4_Columns.IfcHygroscopicMaterialProperties.LowerVaporResistanceFactor)
        End Get
        Set(value As Double?)
            Me.SetDoubleValueIfChanged(DataCube.DataModel.Ifc4_Columns.IfcHygroscopicMaterialProperties.LowerVaporResistanceFactor, value)
        End Set
    End Property
    'p "IsothermalMoistureCapacity" property
    Public Property IsothermalMoistureCapacity As Double?
        Get
            Return Me.GetDoubleValue(DataCube.DataModel.Ifc4_Columns.IfcHygroscopicMaterialProperties.IsothermalMoistureCapacity)
        End Get
        Set(value As Double?)
            Me.SetDoubleValueIfChanged(DataCube.DataModel.Ifc4_Columns.IfcHygroscopicMaterialProperties.IsothermalMoistureCapacity, value)
        End Set
    End Property
    'p "VaporPermeability" property
    Public Property VaporPermeability As Double?
        Get
            Return Me.GetDoubleValue(DataCube.DataModel.Ifc4_Columns.IfcHygroscopicMaterialProperties.VaporPermeability)
        End Get
        Set(value As Double?)
            Me.SetDoubleValueIfChanged(DataCube.DataModel.Ifc4_Columns.IfcHygroscopicMaterialProperties.VaporPermeability, value)
        End Set
    End Property
    'p "MoistureDiffusivity" property
    Public Property MoistureDiffusivity As Double?
        Get
            Return Me.GetDoubleValue(DataCube.DataModel.Ifc4_Columns.IfcHygroscopicMaterialProperties.MoistureDiffusivity)
        End Get
        Set(value As Double?)
            Me.SetDoubleValueIfChanged(DataCube.DataModel.Ifc4_Columns.IfcHygroscopicMaterialProperties.MoistureDiffusivity, value)
        End Set
    End Property
#End Region

End Class
#End Region

#Region "IfcImageTexture"
''' <summary>
''' Surface texture whose only own property is a URL reference string.
''' </summary>
Public Class IfcImageTexture

    Inherits IfcSurfaceTexture

    'l "IfcImageTexture" constructor
#Region "Constructors"

    Public Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As Model)
        MyBase.New(True)
        Dim table As Table = model.Tables.Item(IFC4.Ifc4_TableNames.IfcImageTexture)
        SetTable(table, False)
    End Sub

#End Region

#Region "Properties"
    'p "UrlReference" property
    Public Property UrlReference As String
        Get
            ' The reference is read and written as a plain string; this code does not parse or
            ' check it.
            Return Me.GetStringValue(DataCube.DataModel.Ifc4_Columns.IfcImageTexture.UrlReference)
        End Get
        Set(value As String)
            Me.SetStringValueIfChanged(DataCube.DataModel.Ifc4_Columns.IfcImageTexture.UrlReference, value)
        End Set
    End Property
#End Region

End Class
#End Region

End Namespace
