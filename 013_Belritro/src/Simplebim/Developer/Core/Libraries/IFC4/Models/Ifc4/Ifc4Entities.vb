' Wraps rows of a DataModel table as typed IFC4 entity objects for doors, door linings, door
' panels, door styles and types, and one predefined colour, with one partial class per entity.
' Each class can be built around an existing DataModel.Row, or, given a DataModel.Model, bound to
' the table that model holds under the class's CLASS_NAME. The properties hold no state of their
' own: each getter reads a named field through an inherited typed helper, and each setter writes
' it back through the matching IfChanged helper. Properties that point at another entity pass the
' referenced row through Factory.GetWrapper to get a typed wrapper back.
#Region "Imports"

Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.DC
Imports Belritro.Simplebim.Developer.Core.Libraries.DC.Model
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC2x3
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Models.Ifc2x3
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Models.Ifc2x3.MeasureResource
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4.GeometricConstraintResource

#End Region 'Imports

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4



  Partial Public Class IfcDocumentReference
    Inherits IfcExternalReference

#Region "Constructors"

    ''' <summary>
    ''' Wraps an existing row, for example one already read from a model, and hands it unchanged to
    ''' the base constructor, so every property below reads and writes that row.
    ''' </summary>
    Public Sub New(ByVal row As DataModel.Row)

      MyBase.New(row)

    End Sub

    Public Sub New(ByVal model As DataModel.Model)

      ' The Boolean argument picks the base constructor that takes no row. The table is attached
      ' afterwards by SetTable because a Visual Basic constructor must call MyBase.New before any
      ' other statement, so it cannot look up the table first.
      MyBase.New(True)

      ' Looks up the table by CLASS_NAME in the model's Tables collection, so the model must
      ' already hold a table under that name for this object to be bound to it.
      Dim tbl = model.Tables(CLASS_NAME)

      ' Binds this new object to the table found above. The False argument is passed to SetTable
      ' unchanged, the same as in every model constructor in this file.
      MyBase.SetTable(tbl, False)

    End Sub

#End Region 'Constructors

#Region "Properties"

    Public Property Description As String
      Get
        ' Reads the field named by FIELD_NAME_Description as a string. Every accessor in this file
        ' is keyed by a FIELD_NAME constant in this way, never by a literal field name.
        Return GetStringValue(FIELD_NAME_Description)
      End Get
      Set(value As String)
        ' Writes through the IfChanged helper, the path used by every setter in this file, rather
        ' than assigning the field directly.
        SetStringValueIfChanged(FIELD_NAME_Description, value)
      End Set
    End Property

    Public Property ReferencedDocument As IfcDocumentInformation
      Get
        ' Turns the referenced row into a wrapper through Factory.GetWrapper. TryCast yields
        ' Nothing instead of throwing when that wrapper is not an IfcDocumentInformation, so
        ' callers must check the result for Nothing.
        Return TryCast(Factory.GetWrapper(GetReferencedRow(FIELD_NAME_ReferencedDocument)), IfcDocumentInformation)
      End Get
      Set(value As IfcDocumentInformation)
        ' value.Row is read directly, so assigning Nothing raises a NullReferenceException. Only a
        ' wrapper that already has a row can be stored as the reference.
        SetReferencedRow(FIELD_NAME_ReferencedDocument, value.Row)
      End Set
    End Property

#End Region 'Properties

  End Class

  Partial Public Class IfcDoor
    Inherits IfcBuildingElement

#Region "Constructors"

    Public Sub New(ByVal row As DataModel.Row)

      MyBase.New(row)

    End Sub

    ''' <summary>
    ''' Passes the row-less construction path up to IfcBuildingElement. IfcDoorStandardCase below
    ''' relies on it: its MyBase.New(True) resolves to this protected constructor before it binds
    ''' its own table.
    ''' </summary>
    Protected Sub New(ByVal dummy As Boolean)

      MyBase.New(dummy)

    End Sub

    Public Sub New(ByVal model As DataModel.Model)

      ' The same row-less path as the other model constructors; the call goes to
      ' IfcBuildingElement because IfcDoor's own dummy constructor is a separate overload.
      MyBase.New(True)

      Dim tbl = model.Tables(CLASS_NAME)

      MyBase.SetTable(tbl, False)

    End Sub

#End Region 'Constructors

#Region "Properties"

    ''' <summary>
    ''' The dimensions are Nullable(Of Double), so Nothing can be passed in and returned. They go
    ''' through the measure helpers, not the plain double helpers.
    ''' </summary>
    Public Property OverallHeight As System.Nullable(Of Double)
      Get
        Return GetMeasureValue(FIELD_NAME_OverallHeight)
      End Get
      Set(value As System.Nullable(Of Double))
        SetMeasureValueIfChanged(FIELD_NAME_OverallHeight, value)
      End Set
    End Property

    Public Property OverallWidth As System.Nullable(Of Double)
      Get
        Return GetMeasureValue(FIELD_NAME_OverallWidth)
      End Get
      Set(value As System.Nullable(Of Double))
        SetMeasureValueIfChanged(FIELD_NAME_OverallWidth, value)
      End Set
    End Property

    ''' <summary>
    ''' Predefined and operation types are kept as plain strings, so this class does no enumeration
    ''' check, and whatever string is assigned reaches the setter helper as given.
    ''' </summary>
    Public Property PredefinedType As String
      Get
        Return GetStringValue(FIELD_NAME_PredefinedType)
      End Get
      Set(value As String)
        SetStringValueIfChanged(FIELD_NAME_PredefinedType, value)
      End Set
    End Property

    Public Property OperationType As String
      Get
        Return GetStringValue(FIELD_NAME_OperationType)
      End Get
      Set(value As String)
        SetStringValueIfChanged(FIELD_NAME_OperationType, value)
      End Set
    End Property

    ''' <summary>
    ''' Stored in its own string field, apart from OperationType, and read and written by the same
    ''' string helper pair.
    ''' </summary>
    Public Property UserDefinedOperationType As String
      Get
        Return GetStringValue(FIELD_NAME_UserDefinedOperationType)
      End Get
      Set(value As String)
        SetStringValueIfChanged(FIELD_NAME_UserDefinedOperationType, value)
      End Set
    End Property

#End Region 'Properties

  End Class

  Partial Public Class IfcDoorLiningProperties
    Inherits IfcPreDefinedPropertySet

#Region "Constructors"

    Public Sub New(ByVal row As DataModel.Row)

      MyBase.New(row)

    End Sub

    Public Sub New(ByVal model As DataModel.Model)

      MyBase.New(True)

      Dim tbl = model.Tables(CLASS_NAME)

      MyBase.SetTable(tbl, False)

    End Sub

#End Region 'Constructors

#Region "Properties"

    ''' <summary>
    ''' Every numeric lining, threshold, transom, casing and panel-offset property in this class
    ''' follows one pattern: GetMeasureValue to read and SetMeasureValueIfChanged to write, each
    ''' keyed by its own FIELD_NAME constant.
    ''' </summary>
    Public Property LiningDepth As System.Nullable(Of Double)
      Get
        Return GetMeasureValue(FIELD_NAME_LiningDepth)
      End Get
      Set(value As System.Nullable(Of Double))
        SetMeasureValueIfChanged(FIELD_NAME_LiningDepth, value)
      End Set
    End Property

    Public Property LiningThickness As System.Nullable(Of Double)
      Get
        Return GetMeasureValue(FIELD_NAME_LiningThickness)
      End Get
      Set(value As System.Nullable(Of Double))
        SetMeasureValueIfChanged(FIELD_NAME_LiningThickness, value)
      End Set
    End Property

    Public Property ThresholdDepth As System.Nullable(Of Double)
      Get
        Return GetMeasureValue(FIELD_NAME_ThresholdDepth)
      End Get
      Set(value As System.Nullable(Of Double))
        SetMeasureValueIfChanged(FIELD_NAME_ThresholdDepth, value)
      End Set
    End Property

    Public Property ThresholdThickness As System.Nullable(Of Double)
      Get
        Return GetMeasureValue(FIELD_NAME_ThresholdThickness)
      End Get
      Set(value As System.Nullable(Of Double))
        SetMeasureValueIfChanged(FIELD_NAME_ThresholdThickness, value)
      End Set
    End Property

    Public Property TransomThickness As System.Nullable(Of Double)
      Get
        Return GetMeasureValue(FIELD_NAME_TransomThickness)
      End Get
      Set(value As System.Nullable(Of Double))
        SetMeasureValueIfChanged(FIELD_NAME_TransomThickness, value)
      End Set
    End Property

    Public Property TransomOffset As System.Nullable(Of Double)
      Get
        Return GetMeasureValue(FIELD_NAME_TransomOffset)
      End Get
      Set(value As System.Nullable(Of Double))
        SetMeasureValueIfChanged(FIELD_NAME_TransomOffset, value)
      End Set
    End Property

    Public Property LiningOffset As System.Nullable(Of Double)
      Get
        Return GetMeasureValue(FIELD_NAME_LiningOffset)
      End Get
      Set(value As System.Nullable(Of Double))
        SetMeasureValueIfChanged(FIELD_NAME_LiningOffset, value)
      End Set
    End Property

    Public Property ThresholdOffset As System.Nullable(Of Double)
      Get
        Return GetMeasureValue(FIELD_NAME_ThresholdOffset)
      End Get
      Set(value As System.Nullable(Of Double))
        SetMeasureValueIfChanged(FIELD_NAME_ThresholdOffset, value)
      End Set
    End Property

    Public Property CasingThickness As System.Nullable(Of Double)
      Get
        Return GetMeasureValue(FIELD_NAME_CasingThickness)
      End Get
      Set(value As System.Nullable(Of Double))
        SetMeasureValueIfChanged(FIELD_NAME_CasingThickness, value)
      End Set
    End Property

    Public Property CasingDepth As System.Nullable(Of Double)
      Get
        Return GetMeasureValue(FIELD_NAME_CasingDepth)
      End Get
      Set(value As System.Nullable(Of Double))
        SetMeasureValueIfChanged(FIELD_NAME_CasingDepth, value)
      End Set
    End Property

    Public Property ShapeAspectStyle As IfcShapeAspect
      Get
        ' The same reference pattern as ReferencedDocument: a referenced row whose wrapper is not
        ' an IfcShapeAspect reads back as Nothing.
        Return TryCast(Factory.GetWrapper(GetReferencedRow(FIELD_NAME_ShapeAspectStyle)), IfcShapeAspect)
      End Get
      Set(value As IfcShapeAspect)
        ' Assigning Nothing throws on value.Row, so clearing this reference cannot be done through
        ' the property.
        SetReferencedRow(FIELD_NAME_ShapeAspectStyle, value.Row)
      End Set
    End Property

    Public Property LiningToPanelOffsetX As System.Nullable(Of Double)
      Get
        Return GetMeasureValue(FIELD_NAME_LiningToPanelOffsetX)
      End Get
      Set(value As System.Nullable(Of Double))
        SetMeasureValueIfChanged(FIELD_NAME_LiningToPanelOffsetX, value)
      End Set
    End Property

    Public Property LiningToPanelOffsetY As System.Nullable(Of Double)
      Get
        Return GetMeasureValue(FIELD_NAME_LiningToPanelOffsetY)
      End Get
      Set(value As System.Nullable(Of Double))
        SetMeasureValueIfChanged(FIELD_NAME_LiningToPanelOffsetY, value)
      End Set
    End Property

#End Region 'Properties

  End Class

  Partial Public Class IfcDoorPanelProperties
    Inherits IfcPreDefinedPropertySet

#Region "Constructors"

    ''' <summary>
    ''' Wraps an existing panel properties row; the model constructor below binds to the table
    ''' instead.
    ''' </summary>
    Public Sub New(ByVal row As DataModel.Row)

      MyBase.New(row)

    End Sub

    Public Sub New(ByVal model As DataModel.Model)

      MyBase.New(True)

      Dim tbl = model.Tables(CLASS_NAME)

      MyBase.SetTable(tbl, False)

    End Sub

#End Region 'Constructors

#Region "Properties"

    Public Property PanelDepth As System.Nullable(Of Double)
      Get
        Return GetMeasureValue(FIELD_NAME_PanelDepth)
      End Get
      Set(value As System.Nullable(Of Double))
        SetMeasureValueIfChanged(FIELD_NAME_PanelDepth, value)
      End Set
    End Property

    Public Property PanelOperation As String
      Get
        Return GetStringValue(FIELD_NAME_PanelOperation)
      End Get
      Set(value As String)
        SetStringValueIfChanged(FIELD_NAME_PanelOperation, value)
      End Set
    End Property

    ''' <summary>
    ''' PanelWidth is the only numeric property in this class read through GetDoubleValue and
    ''' written through SetDoubleValueIfChanged instead of the measure helpers, so it follows that
    ''' helper pair's conversion.
    ''' </summary>
    Public Property PanelWidth As System.Nullable(Of Double)
      Get
        Return GetDoubleValue(FIELD_NAME_PanelWidth)
      End Get
      Set(value As System.Nullable(Of Double))
        SetDoubleValueIfChanged(FIELD_NAME_PanelWidth, value)
      End Set
    End Property

    Public Property PanelPosition As String
      Get
        Return GetStringValue(FIELD_NAME_PanelPosition)
      End Get
      Set(value As String)
        SetStringValueIfChanged(FIELD_NAME_PanelPosition, value)
      End Set
    End Property

    Public Property ShapeAspectStyle As IfcShapeAspect
      Get
        ' Shares the ShapeAspectStyle pattern of IfcDoorLiningProperties: a reference of the wrong
        ' type reads back as Nothing, and assigning Nothing throws.
        Return TryCast(Factory.GetWrapper(GetReferencedRow(FIELD_NAME_ShapeAspectStyle)), IfcShapeAspect)
      End Get
      Set(value As IfcShapeAspect)
        SetReferencedRow(FIELD_NAME_ShapeAspectStyle, value.Row)
      End Set
    End Property

#End Region 'Properties

  End Class

  Partial Public Class IfcDoorStandardCase
    Inherits IfcDoor

#Region "Constructors"

    Public Sub New(ByVal row As DataModel.Row)

      MyBase.New(row)

    End Sub

    Public Sub New(ByVal model As DataModel.Model)

      ' The class adds no properties, so everything it exposes comes from IfcDoor. This call
      ' reaches IfcDoor's protected dummy constructor, and the table is bound afterwards as in the
      ' other model constructors.
      MyBase.New(True)

      Dim tbl = model.Tables(CLASS_NAME)

      MyBase.SetTable(tbl, False)

    End Sub

#End Region 'Constructors

  End Class

  Partial Public Class IfcDoorStyle
    Inherits IfcTypeProduct

#Region "Constructors"

    Public Sub New(ByVal row As DataModel.Row)

      MyBase.New(row)

    End Sub

    Public Sub New(ByVal model As DataModel.Model)

      MyBase.New(True)

      Dim tbl = model.Tables(CLASS_NAME)

      MyBase.SetTable(tbl, False)

    End Sub

#End Region 'Constructors

#Region "Properties"

    ''' <summary>
    ''' OperationType and ConstructionType are free strings read and written by the string helper
    ''' pair, with no check on their values here.
    ''' </summary>
    Public Property OperationType As String
      Get
        Return GetStringValue(FIELD_NAME_OperationType)
      End Get
      Set(value As String)
        SetStringValueIfChanged(FIELD_NAME_OperationType, value)
      End Set
    End Property

    Public Property ConstructionType As String
      Get
        Return GetStringValue(FIELD_NAME_ConstructionType)
      End Get
      Set(value As String)
        SetStringValueIfChanged(FIELD_NAME_ConstructionType, value)
      End Set
    End Property

    ''' <summary>
    ''' The flags are Nullable(Of Boolean), so each has three states: True, False and Nothing. They
    ''' are read and written through the Boolean helper pair.
    ''' </summary>
    Public Property ParameterTakesPrecedence As System.Nullable(Of Boolean)
      Get
        Return GetBooleanValue(FIELD_NAME_ParameterTakesPrecedence)
      End Get
      Set(value As System.Nullable(Of Boolean))
        SetBooleanValueIfChanged(FIELD_NAME_ParameterTakesPrecedence, value)
      End Set
    End Property

    ''' <summary>
    ''' Read and written independently of ParameterTakesPrecedence; setting one flag does not change
    ''' the other.
    ''' </summary>
    Public Property Sizeable As System.Nullable(Of Boolean)
      Get
        Return GetBooleanValue(FIELD_NAME_Sizeable)
      End Get
      Set(value As System.Nullable(Of Boolean))
        SetBooleanValueIfChanged(FIELD_NAME_Sizeable, value)
      End Set
    End Property

#End Region 'Properties

  End Class

  Partial Public Class IfcDoorType
    Inherits IfcBuildingElementType

#Region "Constructors"

    Public Sub New(ByVal row As DataModel.Row)

      MyBase.New(row)

    End Sub

    Public Sub New(ByVal model As DataModel.Model)

      MyBase.New(True)

      Dim tbl = model.Tables(CLASS_NAME)

      MyBase.SetTable(tbl, False)

    End Sub

#End Region 'Constructors

#Region "Properties"

    ''' <summary>
    ''' Mirrors the type fields of IfcDoor: the predefined type, operation type and user-defined
    ''' operation type are plain strings with no checks in this class.
    ''' </summary>
    Public Property PredefinedType As String
      Get
        Return GetStringValue(FIELD_NAME_PredefinedType)
      End Get
      Set(value As String)
        SetStringValueIfChanged(FIELD_NAME_PredefinedType, value)
      End Set
    End Property

    Public Property OperationType As String
      Get
        Return GetStringValue(FIELD_NAME_OperationType)
      End Get
      Set(value As String)
        SetStringValueIfChanged(FIELD_NAME_OperationType, value)
      End Set
    End Property

    ''' <summary>
    ''' The same three-state Nullable(Of Boolean) flag as on IfcDoorStyle, handled by the same
    ''' Boolean helper pair.
    ''' </summary>
    Public Property ParameterTakesPrecedence As System.Nullable(Of Boolean)
      Get
        Return GetBooleanValue(FIELD_NAME_ParameterTakesPrecedence)
      End Get
      Set(value As System.Nullable(Of Boolean))
        SetBooleanValueIfChanged(FIELD_NAME_ParameterTakesPrecedence, value)
      End Set
    End Property

    Public Property UserDefinedOperationType As String
      Get
        Return GetStringValue(FIELD_NAME_UserDefinedOperationType)
      End Get
      Set(value As String)
        SetStringValueIfChanged(FIELD_NAME_UserDefinedOperationType, value)
      End Set
    End Property

#End Region 'Properties

  End Class

  Partial Public Class IfcDraughtingPreDefinedColour
    Inherits IfcPreDefinedColour

#Region "Constructors"

    ''' <summary>
    ''' The class adds no properties of its own; all of its values come through IfcPreDefinedColour.
    ''' </summary>
    Public Sub New(ByVal row As DataModel.Row)

      MyBase.New(row)

    End Sub

    Public Sub New(ByVal model As DataModel.Model)

      ' The row-less base path again, followed by binding to the table for this class's
      ' CLASS_NAME.
      MyBase.New(True)

      Dim tbl = model.Tables(CLASS_NAME)

      MyBase.SetTable(tbl, False)

    End Sub

#End Region 'Constructors

  End Class

End Namespace
