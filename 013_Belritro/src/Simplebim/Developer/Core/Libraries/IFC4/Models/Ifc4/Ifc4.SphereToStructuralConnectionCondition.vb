' Wraps rows of a data-cube model as typed IFC4 entity objects: spheres, stack terminals, stairs,
' stair flights and their types, the structural analysis model, and the abstract structural
' activity, action, connection and connection-condition bases. Each concrete class either wraps an
' existing Row or is built against a Model, where the base is first constructed through its
' Boolean constructor and then bound to the table whose key repeats the class name. Properties
' keep no state of their own: scalar ones read and write a named column through base helpers, and
' reference ones fetch the referenced row and turn it into a wrapper through Factory.GetWrapper,
' keeping it only when it has the expected type. Collection properties build a fresh list on every
' read and replace the whole referenced list on every write.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    ''' <summary>
    ''' A CSG primitive whose only column of its own is Radius; everything else comes from
    ''' IfcCsgPrimitive3D and its bases.
    ''' </summary>
    Public Class IfcSphere
        Inherits IfcCsgPrimitive3D

#Region "Constructors"
        ''' <summary>
        ''' Wraps a row that already exists; the row goes straight to the base constructor, and this
        ''' class adds no checks of its own.
        ''' </summary>
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Builds the wrapper from a model instead of a row: the Boolean base constructor runs
        ''' first with no row, then the table keyed "IfcSphere" is bound, so that key must exist in
        ''' model.Tables or the lookup fails.
        ''' </summary>
        Public Sub New(model As Model)
            MyBase.New(True)
            Me.SetTable(model.Tables("IfcSphere"), False)
        End Sub
#End Region

#Region "Properties"
        ''' <summary>
        ''' Nullable so that a missing radius reads and writes as Nothing rather than a number;
        ''' lengths use the measure helpers, not the integer or string ones.
        ''' </summary>
        Public Property Radius() As System.Nullable(Of Double)
            Get
                Return (Me.GetMeasureValue("Radius"))
            End Get
            Set(value As System.Nullable(Of Double))
                Me.SetMeasureValueIfChanged("Radius", value)
            End Set
        End Property

#End Region
    End Class

    Public Class IfcStackTerminal
        Inherits IfcFlowTerminal

#Region "Constructors"
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Same two-step pattern as IfcSphere, bound to the "IfcStackTerminal" table once the base
        ''' has been built.
        ''' </summary>
        Public Sub New(model As Model)
            MyBase.New(True)
            Me.SetTable(model.Tables("IfcStackTerminal"), False)
        End Sub
#End Region

#Region "Properties"
        ''' <summary>
        ''' Held as a plain string, so this class accepts any text; nothing here limits it to a
        ''' fixed set of values.
        ''' </summary>
        Public Property PredefinedType() As String
            Get
                Return (Me.GetStringValue("PredefinedType"))
            End Get
            Set(value As String)
                Me.SetStringValueIfChanged("PredefinedType", value)
            End Set
        End Property

#End Region
    End Class

    Public Class IfcStackTerminalType
        Inherits IfcFlowTerminalType

#Region "Constructors"
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Me.SetTable(model.Tables("IfcStackTerminalType"), False)
        End Sub
#End Region

#Region "Properties"
        Public Property PredefinedType() As String
            Get
                Return (Me.GetStringValue("PredefinedType"))
            End Get
            Set(value As String)
                Me.SetStringValueIfChanged("PredefinedType", value)
            End Set
        End Property

#End Region
    End Class

    Public Class IfcStair
        Inherits IfcBuildingElement

#Region "Constructors"
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            ' Each Model constructor names its own table, so a class copied from another must
            ' change this key or it will bind to the wrong table.
            Me.SetTable(model.Tables("IfcStair"), False)
        End Sub
#End Region

#Region "Properties"
        Public Property PredefinedType() As String
            Get
                Return (Me.GetStringValue("PredefinedType"))
            End Get
            Set(value As String)
                Me.SetStringValueIfChanged("PredefinedType", value)
            End Set
        End Property

#End Region
    End Class

    Public Class IfcStairFlight
        Inherits IfcBuildingElement

#Region "Constructors"
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Me.SetTable(model.Tables("IfcStairFlight"), False)
        End Sub
#End Region

#Region "Properties"
        ''' <summary>
        ''' Counts use the integer helpers and lengths such as RiserHeight and TreadLength use the
        ''' measure helpers; each property touches only its own column, so nothing here checks that
        ''' risers, treads and heights agree with one another.
        ''' </summary>
        Public Property NumberOfRisers() As System.Nullable(Of Integer)
            Get
                Return (Me.GetIntegerValue("NumberOfRisers"))
            End Get
            Set(value As System.Nullable(Of Integer))
                Me.SetIntegerValueIfChanged("NumberOfRisers", value)
            End Set
        End Property

        Public Property NumberOfTreads() As System.Nullable(Of Integer)
            Get
                Return (Me.GetIntegerValue("NumberOfTreads"))
            End Get
            Set(value As System.Nullable(Of Integer))
                Me.SetIntegerValueIfChanged("NumberOfTreads", value)
            End Set
        End Property

        Public Property RiserHeight() As System.Nullable(Of Double)
            Get
                Return (Me.GetMeasureValue("RiserHeight"))
            End Get
            Set(value As System.Nullable(Of Double))
                Me.SetMeasureValueIfChanged("RiserHeight", value)
            End Set
        End Property

        Public Property TreadLength() As System.Nullable(Of Double)
            Get
                Return (Me.GetMeasureValue("TreadLength"))
            End Get
            Set(value As System.Nullable(Of Double))
                Me.SetMeasureValueIfChanged("TreadLength", value)
            End Set
        End Property

        Public Property PredefinedType() As String
            Get
                Return (Me.GetStringValue("PredefinedType"))
            End Get
            Set(value As String)
                Me.SetStringValueIfChanged("PredefinedType", value)
            End Set
        End Property

#End Region
    End Class

    Public Class IfcStairFlightType
        Inherits IfcBuildingElementType

#Region "Constructors"
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Me.SetTable(model.Tables("IfcStairFlightType"), False)
        End Sub
#End Region

#Region "Properties"
        Public Property PredefinedType() As String
            Get
                Return (Me.GetStringValue("PredefinedType"))
            End Get
            Set(value As String)
                Me.SetStringValueIfChanged("PredefinedType", value)
            End Set
        End Property

#End Region
    End Class

    Public Class IfcStairType
        Inherits IfcBuildingElementType

#Region "Constructors"
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Me.SetTable(model.Tables("IfcStairType"), False)
        End Sub
#End Region

#Region "Properties"
        Public Property PredefinedType() As String
            Get
                Return (Me.GetStringValue("PredefinedType"))
            End Get
            Set(value As String)
                Me.SetStringValueIfChanged("PredefinedType", value)
            End Set
        End Property

#End Region
    End Class

    ''' <summary>
    ''' Abstract: both constructors are Protected, so only subclasses can create it, either from a
    ''' row or through the Boolean path their Model constructors use.
    ''' </summary>
    Public MustInherit Class IfcStructuralAction
        Inherits IfcStructuralActivity

#Region "Constructors"
        Protected Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' The flag is only passed up the chain; its meaning lives in the base classes.
        ''' </summary>
        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub
#End Region

#Region "Properties"
        ''' <summary>
        ''' A nullable Boolean, so a third state, Nothing, is available besides True and False.
        ''' </summary>
        Public Property DestabilizingLoad() As System.Nullable(Of Boolean)
            Get
                Return (Me.GetBooleanValue("DestabilizingLoad"))
            End Get
            Set(value As System.Nullable(Of Boolean))
                Me.SetBooleanValueIfChanged("DestabilizingLoad", value)
            End Set
        End Property

#End Region
    End Class

    ''' <summary>
    ''' Abstract base for structural activities that adds a referenced load and a GlobalOrLocal
    ''' string on top of IfcProduct.
    ''' </summary>
    Public MustInherit Class IfcStructuralActivity
        Inherits IfcProduct

#Region "Constructors"
        Protected Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub
#End Region

#Region "Properties"
        Public Property AppliedLoad() As IfcStructuralLoad
            Get
                ' The referenced row is wrapped by the factory, and the result is returned only if
                ' it is an IfcStructuralLoad; with no reference, or one whose wrapper is another
                ' type, the getter returns Nothing rather than throwing, and the TryCast always
                ' succeeds once the TypeOf test has passed.
                Dim wrapper As Ifc4Base = Factory.GetWrapper(Me.GetReferencedRow("AppliedLoad"))
                If wrapper IsNot Nothing AndAlso TypeOf (wrapper) Is IfcStructuralLoad Then
                    Return TryCast(wrapper, IfcStructuralLoad)
                Else
                    Return Nothing
                End If
            End Get
            Set(value As IfcStructuralLoad)
                ' Reads value.Row, so value must not be Nothing; this setter offers no way to
                ' clear the reference.
                Me.SetReferencedRow("AppliedLoad", value.Row)
            End Set
        End Property

        ''' <summary>
        ''' A plain string column; any text is stored as given.
        ''' </summary>
        Public Property GlobalOrLocal() As String
            Get
                Return (Me.GetStringValue("GlobalOrLocal"))
            End Get
            Set(value As String)
                Me.SetStringValueIfChanged("GlobalOrLocal", value)
            End Set
        End Property

#End Region
    End Class

    Public Class IfcStructuralAnalysisModel
        Inherits IfcSystem

#Region "Constructors"
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As Model)
            MyBase.New(True)
            Me.SetTable(model.Tables("IfcStructuralAnalysisModel"), False)
        End Sub
#End Region

#Region "Properties"
        Public Property PredefinedType() As String
            Get
                Return (Me.GetStringValue("PredefinedType"))
            End Get
            Set(value As String)
                Me.SetStringValueIfChanged("PredefinedType", value)
            End Set
        End Property

        Public Property OrientationOf2DPlane() As IfcAxis2Placement3D
            Get
                Dim wrapper As Ifc4Base = Factory.GetWrapper(Me.GetReferencedRow("OrientationOf2DPlane"))
                If wrapper IsNot Nothing AndAlso TypeOf (wrapper) Is IfcAxis2Placement3D Then
                    Return TryCast(wrapper, IfcAxis2Placement3D)
                Else
                    Return Nothing
                End If
            End Get
            Set(value As IfcAxis2Placement3D)
                Me.SetReferencedRow("OrientationOf2DPlane", value.Row)
            End Set
        End Property

        ''' <summary>
        ''' Builds a new list on each read, so adding to or removing from the returned list does not
        ''' change the model; assign a list back through the setter instead. Rows whose wrappers are
        ''' not IfcStructuralLoadGroup are skipped: with three referenced rows, one of which wraps
        ''' another type, the result holds two items. Missing or empty references give an empty
        ''' list, never Nothing.
        ''' </summary>
        Public Property LoadedBy() As List(Of IfcStructuralLoadGroup)
            Get
                Dim result As New List(Of IfcStructuralLoadGroup)
                Dim rows As List(Of Row) = Me.GetReferencedRowList("LoadedBy")
                Dim wrapper As Ifc4Base
                If rows IsNot Nothing AndAlso rows.Count > 0 Then
                    For Each rowItem As Row In rows
                        wrapper = Factory.GetWrapper(rowItem)
                        If wrapper IsNot Nothing AndAlso TypeOf (wrapper) Is IfcStructuralLoadGroup Then
                            result.Add(TryCast(wrapper, IfcStructuralLoadGroup))
                        End If
                    Next
                End If
                Return result
            End Get
            Set(value As List(Of IfcStructuralLoadGroup))
                ' Replaces the whole reference list with the Row of each item in order; an empty
                ' list writes an empty list, while a Nothing list or a Nothing item throws when it
                ' is iterated or its Row is read.
                Dim rows As New List(Of Row)
                For Each item As IfcStructuralLoadGroup In value
                    rows.Add(item.Row)
                Next
                Me.SetReferencedRowList("LoadedBy", rows)
            End Set
        End Property

        ''' <summary>
        ''' Follows the same rules as LoadedBy: a fresh list on each read, with rows of other types
        ''' skipped.
        ''' </summary>
        Public Property HasResults() As List(Of IfcStructuralResultGroup)
            Get
                Dim result As New List(Of IfcStructuralResultGroup)
                Dim rows As List(Of Row) = Me.GetReferencedRowList("HasResults")
                Dim wrapper As Ifc4Base
                If rows IsNot Nothing AndAlso rows.Count > 0 Then
                    For Each rowItem As Row In rows
                        wrapper = Factory.GetWrapper(rowItem)
                        If wrapper IsNot Nothing AndAlso TypeOf (wrapper) Is IfcStructuralResultGroup Then
                            result.Add(TryCast(wrapper, IfcStructuralResultGroup))
                        End If
                    Next
                End If
                Return result
            End Get
            Set(value As List(Of IfcStructuralResultGroup))
                ' As with LoadedBy, the whole list is replaced, not merged with the rows already
                ' referenced.
                Dim rows As New List(Of Row)
                For Each item As IfcStructuralResultGroup In value
                    rows.Add(item.Row)
                Next
                Me.SetReferencedRowList("HasResults", rows)
            End Set
        End Property

        Public Property SharedPlacement() As IfcObjectPlacement
            Get
                ' Any wrapper that is an IfcObjectPlacement, including a subclass, is accepted
                ' because TypeOf also matches derived types.
                Dim wrapper As Ifc4Base = Factory.GetWrapper(Me.GetReferencedRow("SharedPlacement"))
                If wrapper IsNot Nothing AndAlso TypeOf (wrapper) Is IfcObjectPlacement Then
                    Return TryCast(wrapper, IfcObjectPlacement)
                Else
                    Return Nothing
                End If
            End Get
            Set(value As IfcObjectPlacement)
                ' As with the other reference setters, passing Nothing throws instead of clearing
                ' the reference.
                Me.SetReferencedRow("SharedPlacement", value.Row)
            End Set
        End Property

#End Region
    End Class

    Public MustInherit Class IfcStructuralConnection
        Inherits IfcStructuralItem

#Region "Constructors"
        Protected Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub
#End Region

#Region "Properties"
        ''' <summary>
        ''' Returns Nothing when the referenced row is absent or does not wrap an
        ''' IfcBoundaryCondition.
        ''' </summary>
        Public Property AppliedCondition() As IfcBoundaryCondition
            Get
                Dim wrapper As Ifc4Base = Factory.GetWrapper(Me.GetReferencedRow("AppliedCondition"))
                If wrapper IsNot Nothing AndAlso TypeOf (wrapper) Is IfcBoundaryCondition Then
                    Return TryCast(wrapper, IfcBoundaryCondition)
                Else
                    Return Nothing
                End If
            End Get
            Set(value As IfcBoundaryCondition)
                Me.SetReferencedRow("AppliedCondition", value.Row)
            End Set
        End Property

#End Region
    End Class

    ''' <summary>
    ''' Derives directly from Ifc4Base rather than from a product or item class, and adds only a
    ''' Name column.
    ''' </summary>
    Public MustInherit Class IfcStructuralConnectionCondition
        Inherits Ifc4Base

#Region "Constructors"
        Protected Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Unlike the other Boolean constructors here, this one does not forward the flag; it
        ''' relies on the implicit call to the base class's parameterless constructor.
        ''' </summary>
        Protected Sub New(dummy As Boolean)
        End Sub
#End Region

#Region "Properties"
        ''' <summary>
        ''' Stored as a plain string column; Nothing is passed through to the string helpers
        ''' unchanged.
        ''' </summary>
        Public Property Name() As String
            Get
                Return (Me.GetStringValue("Name"))
            End Get
            Set(value As String)
                Me.SetStringValueIfChanged("Name", value)
            End Set
        End Property

#End Region
    End Class

End Namespace
