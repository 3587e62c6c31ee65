' Wraps rows of a table-based data model as typed IFC4 entity classes, each exposing the entity's
' attributes as properties that read and write values by attribute index through helpers inherited
' from the base classes. Every concrete class has two constructors: one wraps an existing Row, the
' other passes True to the base constructor and then hands the model's table for that entity to
' SetTable. Reference attributes turn rows into wrapper objects through Factory.GetWrapper and
' keep only wrappers of the expected type, while their setters write back each wrapper's Row.
' IfcTypeObject and the MustInherit IfcTypeProcess add a protected Boolean constructor so
' subclasses can run the same table-selecting sequence.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Library.Core
Imports Belritro.Simplebim.Developer.Core.Library.IFC.Interface
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.DataModel.Ifc4

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public Class IfcTransformerType
    Inherits IfcEnergyConversionDeviceType

#Region "Attributes"
    ''' <summary>
    ''' PredefinedType is held as a plain String rather than an enumeration, so the setter passes
    ''' any text through to SetStringValueIfChanged without checking it against allowed values here.
    ''' </summary>
    Public Property PredefinedType As String
        Get
            Return GetStringValue(IFCAttributeIndex.IfcTransformerType_PredefinedType)
        End Get
        Set(value As String)
            SetStringValueIfChanged(IFCAttributeIndex.IfcTransformerType_PredefinedType, value)
        End Set
    End Property

#End Region

#Region "Constructors"
    ''' <summary>
    ''' Wraps a row that already exists; no table lookup happens, so nothing here checks that the
    ''' row belongs to the IfcTransformerType table.
    ''' </summary>
    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Creates a wrapper for this entity in the given model: the base is built first with True, and
    ''' only afterwards is the table picked by IFCEntityIndex.IfcTransformerType and passed to
    ''' SetTable.
    ''' </summary>
    Public Sub New(model As Model)
        MyBase.New(True)
        Dim table As Table = model.Tables(IFCEntityIndex.IfcTransformerType)
        SetTable(table)
    End Sub

#End Region

End Class


Public Class IfcTransportElement
    Inherits IfcElement

#Region "Attributes"
    Public Property PredefinedType As String
        Get
            Return GetStringValue(IFCAttributeIndex.IfcTransportElement_PredefinedType)
        End Get
        Set(value As String)
            SetStringValueIfChanged(IFCAttributeIndex.IfcTransportElement_PredefinedType, value)
        End Set
    End Property

#End Region

#Region "Constructors"
    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Same construction order as the other model constructors, but keyed by IfcTransportElement,
    ''' so the table comes from this class's own entity index rather than from IfcElement's.
    ''' </summary>
    Public Sub New(model As Model)
        MyBase.New(True)
        Dim table As Table = model.Tables(IFCEntityIndex.IfcTransportElement)
        SetTable(table)
    End Sub

#End Region

End Class


Public Class IfcTransportElementType
    Inherits IfcElementType

#Region "Attributes"
    Public Property PredefinedType As String
        Get
            Return GetStringValue(IFCAttributeIndex.IfcTransportElementType_PredefinedType)
        End Get
        Set(value As String)
            SetStringValueIfChanged(IFCAttributeIndex.IfcTransportElementType_PredefinedType, value)
        End Set
    End Property

#End Region

#Region "Constructors"
    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As Model)
        MyBase.New(True)
        Dim table As Table = model.Tables(IFCEntityIndex.IfcTransportElementType)
        SetTable(table)
    End Sub

#End Region

End Class


Public Class IfcTrapeziumProfileDef
    Inherits IfcParameterizedProfileDef

#Region "Attributes"
    ''' <summary>
    ''' Measures are Double?, so callers can read and assign Nothing; what the stored value becomes
    ''' in that case is left to SetMeasureValueIfChanged.
    ''' </summary>
    Public Property BottomXDim As Double?
        Get
            Return GetMeasureValue(IFCAttributeIndex.IfcTrapeziumProfileDef_BottomXDim)
        End Get
        Set(value As Double?)
            SetMeasureValueIfChanged(IFCAttributeIndex.IfcTrapeziumProfileDef_BottomXDim, value)
        End Set
    End Property

    Public Property TopXDim As Double?
        Get
            Return GetMeasureValue(IFCAttributeIndex.IfcTrapeziumProfileDef_TopXDim)
        End Get
        Set(value As Double?)
            SetMeasureValueIfChanged(IFCAttributeIndex.IfcTrapeziumProfileDef_TopXDim, value)
        End Set
    End Property

    Public Property YDim As Double?
        Get
            Return GetMeasureValue(IFCAttributeIndex.IfcTrapeziumProfileDef_YDim)
        End Get
        Set(value As Double?)
            SetMeasureValueIfChanged(IFCAttributeIndex.IfcTrapeziumProfileDef_YDim, value)
        End Set
    End Property

    ''' <summary>
    ''' TopXOffset goes through the same measure helpers as the three dimensions above, each one
    ''' addressed by its own attribute index.
    ''' </summary>
    Public Property TopXOffset As Double?
        Get
            Return GetMeasureValue(IFCAttributeIndex.IfcTrapeziumProfileDef_TopXOffset)
        End Get
        Set(value As Double?)
            SetMeasureValueIfChanged(IFCAttributeIndex.IfcTrapeziumProfileDef_TopXOffset, value)
        End Set
    End Property

#End Region

#Region "Constructors"
    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' The model constructor selects the IfcTrapeziumProfileDef table, not the
    ''' IfcParameterizedProfileDef one, even though construction runs through that base class.
    ''' </summary>
    Public Sub New(model As Model)
        MyBase.New(True)
        Dim table As Table = model.Tables(IFCEntityIndex.IfcTrapeziumProfileDef)
        SetTable(table)
    End Sub

#End Region

End Class


''' <summary>
''' Declares no attributes of its own; it only supplies the two constructors tied to the
''' IfcTriangulatedFaceSet entity index, and its attributes come from the base classes.
''' </summary>
Public Class IfcTriangulatedFaceSet
    Inherits IfcTessellatedFaceSet

#Region "Attributes"
#End Region

#Region "Constructors"
    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As Model)
        MyBase.New(True)
        Dim table As Table = model.Tables(IFCEntityIndex.IfcTriangulatedFaceSet)
        SetTable(table)
    End Sub

#End Region

End Class


Public Class IfcTrimmedCurve
    Inherits IfcBoundedCurve

#Region "Attributes"
    Public Property BasisCurve() As IfcCurve
        Get
            ' Reads the referenced row and asks Factory for its wrapper; if there is no wrapper,
            ' or the wrapper is not an IfcCurve, the getter returns Nothing instead of raising a
            ' cast error.
            Dim row As Row = MyBase.GetReferencedRow(IFCAttributeIndex.IfcTrimmedCurve_BasisCurve)
            Dim wrapper As Ifc4Base = Factory.GetWrapper(row)
            If wrapper IsNot Nothing AndAlso TypeOf (wrapper) Is IfcCurve Then
                Return DirectCast(wrapper, IfcCurve)
            Else
                Return Nothing
            End If
        End Get

        Set(value As IfcCurve)
            ' value must not be Nothing, because value.Row is read before
            ' SetReferencedRowList-style storage happens; the stored reference is the row, not the
            ' wrapper object.
            MyBase.SetReferencedRow(IFCAttributeIndex.IfcTrimmedCurve_BasisCurve, value.Row)
        End Set
    End Property

    ''' <summary>
    ''' Boolean? lets the sense flag be read or written as Nothing as well as True or False, through
    ''' the Boolean helpers.
    ''' </summary>
    Public Property SenseAgreement As Boolean?
        Get
            Return GetBooleanValue(IFCAttributeIndex.IfcTrimmedCurve_SenseAgreement)
        End Get
        Set(value As Boolean?)
            SetBooleanValueIfChanged(IFCAttributeIndex.IfcTrimmedCurve_SenseAgreement, value)
        End Set
    End Property

    ''' <summary>
    ''' MasterRepresentation is stored as free text, like the PredefinedType attributes, with no
    ''' check on its value here.
    ''' </summary>
    Public Property MasterRepresentation As String
        Get
            Return GetStringValue(IFCAttributeIndex.IfcTrimmedCurve_MasterRepresentation)
        End Get
        Set(value As String)
            SetStringValueIfChanged(IFCAttributeIndex.IfcTrimmedCurve_MasterRepresentation, value)
        End Set
    End Property

#End Region

#Region "Constructors"
    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As Model)
        MyBase.New(True)
        Dim table As Table = model.Tables(IFCEntityIndex.IfcTrimmedCurve)
        SetTable(table)
    End Sub

#End Region

End Class


Public Class IfcTShapeProfileDef
    Inherits IfcParameterizedProfileDef

#Region "Attributes"
    ''' <summary>
    ''' All nine T-shape dimensions below, including the two slopes, use the same Double? measure
    ''' helpers, each addressed by its own attribute index.
    ''' </summary>
    Public Property Depth() As Double?
        Get
            Return GetMeasureValue(IFCAttributeIndex.IfcTShapeProfileDef_Depth)
        End Get
        Set(value As Double?)
            SetMeasureValueIfChanged(IFCAttributeIndex.IfcTShapeProfileDef_Depth, value)
        End Set
    End Property

    Public Property FlangeWidth() As Double?
        Get
            Return GetMeasureValue(IFCAttributeIndex.IfcTShapeProfileDef_FlangeWidth)
        End Get
        Set(value As Double?)
            SetMeasureValueIfChanged(IFCAttributeIndex.IfcTShapeProfileDef_FlangeWidth, value)
        End Set
    End Property

    Public Property WebThickness() As Double?
        Get
            Return GetMeasureValue(IFCAttributeIndex.IfcTShapeProfileDef_WebThickness)
        End Get
        Set(value As Double?)
            SetMeasureValueIfChanged(IFCAttributeIndex.IfcTShapeProfileDef_WebThickness, value)
        End Set
    End Property

    Public Property FlangeThickness() As Double?
        Get
            Return GetMeasureValue(IFCAttributeIndex.IfcTShapeProfileDef_FlangeThickness)
        End Get
        Set(value As Double?)
            SetMeasureValueIfChanged(IFCAttributeIndex.IfcTShapeProfileDef_FlangeThickness, value)
        End Set
    End Property

    Public Property FilletRadius() As Double?
        Get
            Return GetMeasureValue(IFCAttributeIndex.IfcTShapeProfileDef_FilletRadius)
        End Get
        Set(value As Double?)
            SetMeasureValueIfChanged(IFCAttributeIndex.IfcTShapeProfileDef_FilletRadius, value)
        End Set
    End Property

    Public Property FlangeEdgeRadius() As Double?
        Get
            Return GetMeasureValue(IFCAttributeIndex.IfcTShapeProfileDef_FlangeEdgeRadius)
        End Get
        Set(value As Double?)
            SetMeasureValueIfChanged(IFCAttributeIndex.IfcTShapeProfileDef_FlangeEdgeRadius, value)
        End Set
    End Property

    Public Property WebEdgeRadius() As Double?
        Get
            Return GetMeasureValue(IFCAttributeIndex.IfcTShapeProfileDef_WebEdgeRadius)
        End Get
        Set(value As Double?)
            SetMeasureValueIfChanged(IFCAttributeIndex.IfcTShapeProfileDef_WebEdgeRadius, value)
        End Set
    End Property

    Public Property WebSlope() As Double?
        Get
            Return GetMeasureValue(IFCAttributeIndex.IfcTShapeProfileDef_WebSlope)
        End Get
        Set(value As Double?)
            SetMeasureValueIfChanged(IFCAttributeIndex.IfcTShapeProfileDef_WebSlope, value)
        End Set
    End Property

    Public Property FlangeSlope() As Double?
        Get
            Return GetMeasureValue(IFCAttributeIndex.IfcTShapeProfileDef_FlangeSlope)
        End Get
        Set(value As Double?)
            SetMeasureValueIfChanged(IFCAttributeIndex.IfcTShapeProfileDef_FlangeSlope, value)
        End Set
    End Property

#End Region

#Region "Constructors"
    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Model constructor for the T-shape profile; the table is looked up only after the base
    ''' constructor has run.
    ''' </summary>
    Public Sub New(model As Model)
        MyBase.New(True)
        Dim table As Table = model.Tables(IFCEntityIndex.IfcTShapeProfileDef)
        SetTable(table)
    End Sub

#End Region

End Class


Public Class IfcTubeBundle
    Inherits IfcEnergyConversionDevice

#Region "Attributes"
    Public Property PredefinedType As String
        Get
            Return GetStringValue(IFCAttributeIndex.IfcTubeBundle_PredefinedType)
        End Get
        Set(value As String)
            SetStringValueIfChanged(IFCAttributeIndex.IfcTubeBundle_PredefinedType, value)
        End Set
    End Property

#End Region

#Region "Constructors"
    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As Model)
        MyBase.New(True)
        Dim table As Table = model.Tables(IFCEntityIndex.IfcTubeBundle)
        SetTable(table)
    End Sub

#End Region

End Class


Public Class IfcTubeBundleType
    Inherits IfcEnergyConversionDeviceType

#Region "Attributes"
    Public Property PredefinedType As String
        Get
            Return GetStringValue(IFCAttributeIndex.IfcTubeBundleType_PredefinedType)
        End Get
        Set(value As String)
            SetStringValueIfChanged(IFCAttributeIndex.IfcTubeBundleType_PredefinedType, value)
        End Set
    End Property

#End Region

#Region "Constructors"
    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    Public Sub New(model As Model)
        MyBase.New(True)
        Dim table As Table = model.Tables(IFCEntityIndex.IfcTubeBundleType)
        SetTable(table)
    End Sub

#End Region

End Class


Public Class IfcTypeObject
    Inherits IfcObjectDefinition

#Region "Attributes"
    Public Property ApplicableOccurrence As String
        Get
            Return GetStringValue(IFCAttributeIndex.IfcTypeObject_ApplicableOccurrence)
        End Get
        Set(value As String)
            SetStringValueIfChanged(IFCAttributeIndex.IfcTypeObject_ApplicableOccurrence, value)
        End Set
    End Property

    ''' <summary>
    ''' The getter builds a new list on every read, so adding to or removing from the returned list
    ''' does not change the model; to change the references, assign a whole list through the setter.
    ''' </summary>
    Public Property HasPropertySets As List(Of IfcPropertySetDefinition)
        Get
            Dim list As New List(Of IfcPropertySetDefinition)
            Dim refRows As List(Of Row) = MyBase.GetReferencedRowList(IFCAttributeIndex.IfcTypeObject_HasPropertySets)
            ' A Nothing or empty row list skips the loop, so the getter returns an empty list and
            ' never Nothing.
            If refRows IsNot Nothing AndAlso refRows.Count > 0 Then
                For Each refRow As Row In refRows
                    ' Rows whose wrapper is missing or is not an IfcPropertySetDefinition are
                    ' dropped without notice; for example three referenced rows, one wrapping
                    ' another type, give a list of two.
                    Dim wrapper As Ifc4Base = Factory.GetWrapper(refRow)
                    If wrapper IsNot Nothing AndAlso TypeOf (wrapper) Is IfcPropertySetDefinition Then
                        list.Add(DirectCast(wrapper, IfcPropertySetDefinition))
                    End If
                Next
            End If
            Return list
        End Get
        Set(value As List(Of IfcPropertySetDefinition))
            ' Copies each item's Row in order; a Nothing list fails in the For Each loop, and a
            ' Nothing item fails when its Row is read.
            Dim listOfRows As New List(Of Row)
            For Each item As IfcPropertySetDefinition In value
                listOfRows.Add(item.Row)
            Next
            ' The whole row list is handed over in one call, replacing the attribute with exactly
            ' the rows given, in the same order.
            MyBase.SetReferencedRowList(IFCAttributeIndex.IfcTypeObject_HasPropertySets, listOfRows)
        End Set
    End Property

#End Region

#Region "Constructors"
    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' The protected Boolean constructor only forwards to IfcObjectDefinition, so subclasses such
    ''' as IfcTypeProcess can reach the same base construction and then pick their own table.
    ''' </summary>
    Protected Sub New(dummy As Boolean)
        MyBase.New(dummy)
    End Sub

    ''' <summary>
    ''' Creates an IfcTypeObject in its own table, the same two steps as the subclasses: base
    ''' construction with True, then SetTable.
    ''' </summary>
    Public Sub New(model As Model)
        MyBase.New(True)
        Dim table As Table = model.Tables(IFCEntityIndex.IfcTypeObject)
        SetTable(table)
    End Sub

#End Region
End Class


''' <summary>
''' MustInherit and with only protected constructors, so IfcTypeProcess instances exist only through
''' subclasses, which supply their own entity table.
''' </summary>
Public MustInherit Class IfcTypeProcess
    Inherits IfcTypeObject

#Region "Attributes"
    ''' <summary>
    ''' Identification, LongDescription and ProcessType are all free-text attributes read and
    ''' written through the string helpers, each by its own attribute index.
    ''' </summary>
    Public Property Identification As String
        Get
            Return GetStringValue(IFCAttributeIndex.IfcTypeProcess_Identification)
        End Get
        Set(value As String)
            SetStringValueIfChanged(IFCAttributeIndex.IfcTypeProcess_Identification, value)
        End Set
    End Property

    Public Property LongDescription As String
        Get
            Return GetStringValue(IFCAttributeIndex.IfcTypeProcess_LongDescription)
        End Get
        Set(value As String)
            SetStringValueIfChanged(IFCAttributeIndex.IfcTypeProcess_LongDescription, value)
        End Set
    End Property

    Public Property ProcessType As String
        Get
            Return GetStringValue(IFCAttributeIndex.IfcTypeProcess_ProcessType)
        End Get
        Set(value As String)
            SetStringValueIfChanged(IFCAttributeIndex.IfcTypeProcess_ProcessType, value)
        End Set
    End Property

#End Region

#Region "Constructors"
    ''' <summary>
    ''' Lets a subclass wrap an existing row; like the public row constructors, it does no check on
    ''' which table the row comes from.
    ''' </summary>
    Protected Sub New(row As Row)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Forwards the Boolean to IfcTypeObject's protected constructor; a subclass's model
    ''' constructor is expected to call SetTable afterwards with its own table.
    ''' </summary>
    Protected Sub New(dummy As Boolean)
        MyBase.New(dummy)
    End Sub

#End Region

End Class


End Namespace
