' Wraps data-cube rows as typed IFC2x3 entity objects: a rectangular trimmed surface, a
' value-to-document reference, a regular time series, reinforcement property records, reinforcing
' bars and meshes, and two relationship kinds. Each concrete class has two constructors. One wraps
' an existing Row; the other takes a Model, looks up the entity's table by a fixed integer key and
' binds to it with SetTable(table, False). Every property reads and writes one attribute through
' an integer attribute key passed to inherited helpers. References are converted between wrapper
' objects and their Row on each access, so no wrapper state is cached.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.DC

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    ''' <summary>
    ''' A bounded surface built from a basis surface reference, four nullable parameter bounds and
    ''' two nullable sense flags, each held under its own attribute key.
    ''' </summary>
    Public Class IfcRectangularTrimmedSurface
        Inherits IfcBoundedSurface
        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As DataModel.Model)
            ' The model path does not wrap a row. It goes through the Boolean-flag constructor of
            ' the base chain, then attaches the wrapper to this entity's table.
            MyBase.New(True)
            Dim table = model.Tables.Item(1801228288)
            SetTable(table, False)
        End Sub

        Public Property BasisSurface As IfcSurface
            Get
                ' The referenced row is turned into a wrapper by Factory.GetWrapper. A missing
                ' wrapper, or one of any type other than IfcSurface, makes the getter return
                ' Nothing instead of failing on a cast.
                Dim wrapper = Factory.GetWrapper(GetReferencedRow(1219524203))
                If wrapper IsNot Nothing AndAlso TypeOf (wrapper) Is IfcSurface Then
                    Return TryCast(wrapper, IfcSurface)
                End If
                Return Nothing
            End Get
            Set(ByVal value As IfcSurface)
                ' Only the Row behind the wrapper is stored, so the link lives in the data cube
                ' and a later read builds a new wrapper for it.
                SetReferencedRow(1219524203, value.Row)
            End Set
        End Property

        ''' <summary>
        ''' Double? lets the getter pass back an absent value from GetDoubleValue and lets the
        ''' setter accept Nothing.
        ''' </summary>
        Public Property U1 As Double?
            Get
                Return GetDoubleValue(1828768635)
            End Get
            Set(ByVal value As Double?)
                SetDoubleValueIfChanged(1828768635, value)
            End Set
        End Property

        Public Property V1 As Double?
            Get
                Return GetDoubleValue(1828768667)
            End Get
            Set(ByVal value As Double?)
                SetDoubleValueIfChanged(1828768667, value)
            End Set
        End Property

        Public Property U2 As Double?
            Get
                Return GetDoubleValue(1828768699)
            End Get
            Set(ByVal value As Double?)
                SetDoubleValueIfChanged(1828768699, value)
            End Set
        End Property

        Public Property V2 As Double?
            Get
                Return GetDoubleValue(1828768731)
            End Get
            Set(ByVal value As Double?)
                SetDoubleValueIfChanged(1828768731, value)
            End Set
        End Property

        ''' <summary>
        ''' Boolean? gives three states, so Nothing stays distinct from False when read or written.
        ''' </summary>
        Public Property Usense As Boolean?
            Get
                Return GetBooleanValue(1828768763)
            End Get
            Set(ByVal value As Boolean?)
                SetBooleanValueIfChanged(1828768763, value)
            End Set
        End Property

        Public Property Vsense As Boolean?
            Get
                Return GetBooleanValue(1828768794)
            End Get
            Set(ByVal value As Boolean?)
                SetBooleanValueIfChanged(1828768794, value)
            End Set
        End Property
    End Class
End Namespace

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    ''' <summary>
    ''' A record linking a document to applied values, with a name and a description; it derives
    ''' straight from Ifc2x3Base.
    ''' </summary>
    Public Class IfcReferencesValueDocument
        Inherits Ifc2x3Base
        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As DataModel.Model)
            Dim table = model.Tables.Item(1958024652)
            SetTable(table, False)
        End Sub

        Public Property ReferencedDocument As Ifc2x3Base
            Get
                ' Unlike BasisSurface, there is no type filter here: whatever wrapper the factory
                ' builds for the referenced row is returned as Ifc2x3Base.
                Return Factory.GetWrapper(GetReferencedRow(1967356107))
            End Get
            Set(ByVal value As Ifc2x3Base)
                SetReferencedRow(1967356107, value.Row)
            End Set
        End Property

        Public Property ReferencingValues As List(Of IfcAppliedValue)
            Get
                ' A fresh list is built on every read, so adding to or removing from the returned
                ' list changes nothing stored.
                Dim rowResult As New List(Of IfcAppliedValue)()
                Dim referencedRows = GetReferencedRowList(1967356148)
                ' A null or empty row list falls through to an empty list, so callers never get
                ' Nothing.
                If referencedRows IsNot Nothing AndAlso referencedRows.Count > 0 Then
                    For Each row As Row In referencedRows
                        Dim wrapper = Factory.GetWrapper(row)
                        ' Rows whose wrapper is missing or is not an IfcAppliedValue are skipped.
                        ' For example, three stored rows where the second wraps as another type
                        ' give a two-item result.
                        If wrapper IsNot Nothing AndAlso TypeOf (wrapper) Is IfcAppliedValue Then
                            rowResult.Add(TryCast(wrapper, IfcAppliedValue))
                        End If
                    Next
                End If
                Return rowResult
            End Get
            Set(ByVal value As List(Of IfcAppliedValue))
                ' The wrappers are reduced to their rows in the order given and handed over as one
                ' list. To add a single value, read the property, append to the list, and assign
                ' it back.
                Dim referencedRows = New List(Of Row)()
                For Each item In value
                    referencedRows.Add(item.Row)
                Next

                SetReferencedRowList(1967356148, referencedRows)
            End Set
        End Property

        Public Property Name As String
            Get
                Return GetStringValue(1967356274)
            End Get
            Set(ByVal value As String)
                SetStringValueIfChanged(1967356274, value)
            End Set
        End Property

        Public Property Description As String
            Get
                Return GetStringValue(1967356351)
            End Get
            Set(ByVal value As String)
                SetStringValueIfChanged(1967356351, value)
            End Set
        End Property
    End Class
End Namespace

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    ''' <summary>
    ''' A time series whose value entries are held as a list reference under one attribute key.
    ''' </summary>
    Public Class IfcRegularTimeSeries
        Inherits IfcTimeSeries
        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As DataModel.Model)
            MyBase.New(True)
            Dim table = model.Tables.Item(1972537237)
            SetTable(table, False)
        End Sub

        Public Property Values As List(Of IfcTimeSeriesValue)
            Get
                Dim rowResult As New List(Of IfcTimeSeriesValue)()
                Dim referencedRows = GetReferencedRowList(1972537357)
                If referencedRows IsNot Nothing AndAlso referencedRows.Count > 0 Then
                    For Each row As Row In referencedRows
                        Dim wrapper = Factory.GetWrapper(row)
                        If wrapper IsNot Nothing AndAlso TypeOf (wrapper) Is IfcTimeSeriesValue Then
                            rowResult.Add(TryCast(wrapper, IfcTimeSeriesValue))
                        End If
                    Next
                End If
                Return rowResult
            End Get
            Set(ByVal value As List(Of IfcTimeSeriesValue))
                ' The rows go to SetReferencedRowList in the order of the given list, so the order
                ' of the series values is the caller's order.
                Dim referencedRows = New List(Of Row)()
                For Each item In value
                    referencedRows.Add(item.Row)
                Next

                SetReferencedRowList(1972537357, referencedRows)
            End Set
        End Property
    End Class
End Namespace

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    ''' <summary>
    ''' A property record of two string attributes; it derives directly from Ifc2x3Base.
    ''' </summary>
    Public Class IfcReinforcementBarProperties
        Inherits Ifc2x3Base
        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As DataModel.Model)
            Dim table = model.Tables.Item(1980701908)
            SetTable(table, False)
        End Sub

        Public Property SteelGrade As String
            Get
                Return GetStringValue(1980702005)
            End Get
            Set(ByVal value As String)
                SetStringValueIfChanged(1980702005, value)
            End Set
        End Property

        Public Property BarSurface As String
            Get
                Return GetStringValue(1980702101)
            End Get
            Set(ByVal value As String)
                SetStringValueIfChanged(1980702101, value)
            End Set
        End Property
    End Class
End Namespace

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    ''' <summary>
    ''' A property set definition carrying a definition-type string and a list of section
    ''' reinforcement records.
    ''' </summary>
    Public Class IfcReinforcementDefinitionProperties
        Inherits IfcPropertySetDefinition
        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As DataModel.Model)
            MyBase.New(True)
            Dim table = model.Tables.Item(1980702202)
            SetTable(table, False)
        End Sub

        Public Property DefinitionType As String
            Get
                Return GetStringValue(1980702244)
            End Get
            Set(ByVal value As String)
                SetStringValueIfChanged(1980702244, value)
            End Set
        End Property

        Public Property ReinforcementSectionDefinitions As List(Of IfcSectionReinforcementProperties)
            Get
                ' The getter gives a new list per read, dropping rows that do not wrap as
                ' IfcSectionReinforcementProperties; an empty or null row list gives an empty
                ' list.
                Dim rowResult As New List(Of IfcSectionReinforcementProperties)()
                Dim referencedRows = GetReferencedRowList(1980702277)
                If referencedRows IsNot Nothing AndAlso referencedRows.Count > 0 Then
                    For Each row As Row In referencedRows
                        Dim wrapper = Factory.GetWrapper(row)
                        If wrapper IsNot Nothing AndAlso TypeOf (wrapper) Is IfcSectionReinforcementProperties Then
                            rowResult.Add(TryCast(wrapper, IfcSectionReinforcementProperties))
                        End If
                    Next
                End If
                Return rowResult
            End Get
            Set(ByVal value As List(Of IfcSectionReinforcementProperties))
                ' The whole list is written back as rows, so a change to one section needs a read,
                ' an edit and a reassignment of the full list.
                Dim referencedRows = New List(Of Row)()
                For Each item In value
                    referencedRows.Add(item.Row)
                Next

                SetReferencedRowList(1980702277, referencedRows)
            End Set
        End Property
    End Class
End Namespace

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    ''' <summary>
    ''' A concrete reinforcing element; SteelGrade comes from IfcReinforcingElement, and this class
    ''' adds BarRole and BarSurface.
    ''' </summary>
    Public Class IfcReinforcingBar
        Inherits IfcReinforcingElement
        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As DataModel.Model)
            MyBase.New(True)
            Dim table = model.Tables.Item(1980702333)
            SetTable(table, False)
        End Sub

        Public Property BarRole As String
            Get
                Return GetStringValue(1468083325)
            End Get
            Set(ByVal value As String)
                SetStringValueIfChanged(1468083325, value)
            End Set
        End Property

        ''' <summary>
        ''' This key differs from the one IfcReinforcementBarProperties uses for its BarSurface, so
        ''' the two attributes are stored apart even though they share a name.
        ''' </summary>
        Public Property BarSurface As String
            Get
                Return GetStringValue(1980702459)
            End Get
            Set(ByVal value As String)
                SetStringValueIfChanged(1980702459, value)
            End Set
        End Property
    End Class
End Namespace

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    ''' <summary>
    ''' Abstract base for reinforcing elements. Its constructors are protected, so only subclasses
    ''' such as IfcReinforcingBar and IfcReinforcingMesh create instances.
    ''' </summary>
    Public MustInherit Class IfcReinforcingElement
        Inherits IfcBuildingElementComponent
        Protected Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Carries the Boolean flag up the chain for the model-based constructors of subclasses.
        ''' The flag itself is not read here.
        ''' </summary>
        Protected Sub New(ByVal dummy As Boolean)
            MyBase.New(dummy)
        End Sub

        ''' <summary>
        ''' This grade is shared by both subclasses shown. Its key is separate from SteelGrade on
        ''' IfcReinforcementBarProperties.
        ''' </summary>
        Public Property SteelGrade As String
            Get
                Return GetStringValue(1980702385)
            End Get
            Set(ByVal value As String)
                SetStringValueIfChanged(1980702385, value)
            End Set
        End Property
    End Class
End Namespace

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    ''' <summary>
    ''' Adds no attributes of its own; its only difference from IfcReinforcingBar is the table key
    ''' used by the model constructor.
    ''' </summary>
    Public Class IfcReinforcingMesh
        Inherits IfcReinforcingElement
        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As DataModel.Model)
            MyBase.New(True)
            Dim table = model.Tables.Item(1980702560)
            SetTable(table, False)
        End Sub
    End Class
End Namespace

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    ''' <summary>
    ''' An aggregation relationship with no attributes beyond those it inherits from
    ''' IfcRelDecomposes.
    ''' </summary>
    Public Class IfcRelAggregates
        Inherits IfcRelDecomposes
        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As DataModel.Model)
            MyBase.New(True)
            Dim table = model.Tables.Item(1980703883)
            SetTable(table, False)
        End Sub
    End Class
End Namespace

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    ''' <summary>
    ''' Abstract base for assignment relationships, holding the assigned objects and a type string
    ''' shared by its subclasses.
    ''' </summary>
    Public MustInherit Class IfcRelAssigns
        Inherits IfcRelationship
        Protected Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Protected Sub New(ByVal dummy As Boolean)
            MyBase.New(dummy)
        End Sub

        Public Property RelatedObjects As List(Of IfcObjectDefinition)
            Get
                ' The result is a new list on each read, keeping only rows that wrap as
                ' IfcObjectDefinition and yielding an empty list when nothing is stored.
                Dim rowResult As New List(Of IfcObjectDefinition)()
                Dim referencedRows = GetReferencedRowList(1980704136)
                If referencedRows IsNot Nothing AndAlso referencedRows.Count > 0 Then
                    For Each row As Row In referencedRows
                        Dim wrapper = Factory.GetWrapper(row)
                        If wrapper IsNot Nothing AndAlso TypeOf (wrapper) Is IfcObjectDefinition Then
                            rowResult.Add(TryCast(wrapper, IfcObjectDefinition))
                        End If
                    Next
                End If
                Return rowResult
            End Get
            Set(ByVal value As List(Of IfcObjectDefinition))
                ' The objects are stored as their rows in list order; edits to a list obtained
                ' from the getter take effect only once it is assigned back here.
                Dim referencedRows = New List(Of Row)()
                For Each item In value
                    referencedRows.Add(item.Row)
                Next

                SetReferencedRowList(1980704136, referencedRows)
            End Set
        End Property

        ''' <summary>
        ''' A free string stored beside the list. The setter neither checks nor changes it against
        ''' the objects in RelatedObjects.
        ''' </summary>
        Public Property RelatedObjectsType As String
            Get
                Return GetStringValue(1980704194)
            End Get
            Set(ByVal value As String)
                SetStringValueIfChanged(1980704194, value)
            End Set
        End Property
    End Class
End Namespace
