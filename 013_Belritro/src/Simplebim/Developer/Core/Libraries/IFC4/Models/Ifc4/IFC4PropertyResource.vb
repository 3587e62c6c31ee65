' Exposes two window property-set records of the data-cube model as typed objects, each a thin
' view over one Row whose columns are read and written by name through helpers inherited from
' IfcPreDefinedPropertySet. A wrapper is either built around an existing row or, from a Model,
' bound to the table named after its class. Numeric columns are split between the measure helpers
' and the plain double helpers, and every setter goes through an IfChanged variant of its helper.
' The one object-valued column is stored as a row reference and turned back into a typed wrapper
' by Factory on read.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public Class IfcWindowLiningProperties : Inherits IfcPreDefinedPropertySet
        ''' <summary>
        ''' Wraps an existing row; use the Model overload instead to bind a new instance to this
        ''' entity's table.
        ''' </summary>
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub
        Public Sub New(model As Model)
            MyBase.New(True)
            ' The table is found by the literal key "IfcWindowLiningProperties", so it must match
            ' the key in model.Tables exactly; renaming the class does not change it.
            Me.SetTable(model.Tables("IfcWindowLiningProperties"), False)
        End Sub
        ''' <summary>
        ''' Depth, thicknesses and the lining offsets use the measure helpers, while the four
        ''' transom and mullion offsets below use the plain double helpers; keep each column on the
        ''' helper it already uses when editing.
        ''' </summary>
        Public Property LiningDepth As Double?
            Get
                Return GetMeasureValue("LiningDepth")
            End Get
            Set(ByVal value As Double?)
                SetMeasureValueIfChanged("LiningDepth", value)
            End Set
        End Property
        Public Property LiningThickness As Double?
            Get
                Return GetMeasureValue("LiningThickness")
            End Get
            Set(ByVal value As Double?)
                SetMeasureValueIfChanged("LiningThickness", value)
            End Set
        End Property
        Public Property TransomThickness As Double?
            Get
                Return GetMeasureValue("TransomThickness")
            End Get
            Set(ByVal value As Double?)
                SetMeasureValueIfChanged("TransomThickness", value)
            End Set
        End Property
        Public Property MullionThickness As Double?
            Get
                Return GetMeasureValue("MullionThickness")
            End Get
            Set(ByVal value As Double?)
                SetMeasureValueIfChanged("MullionThickness", value)
            End Set
        End Property
        ''' <summary>
        ''' The transom and mullion offsets are read and written with GetDoubleValue and
        ''' SetDoubleValueIfChanged rather than the measure pair used for the lining sizes.
        ''' </summary>
        Public Property FirstTransomOffset As Double?
            Get
                Return GetDoubleValue("FirstTransomOffset")
            End Get
            Set(ByVal value As Double?)
                SetDoubleValueIfChanged("FirstTransomOffset", value)
            End Set
        End Property
        Public Property SecondTransomOffset As Double?
            Get
                Return GetDoubleValue("SecondTransomOffset")
            End Get
            Set(ByVal value As Double?)
                SetDoubleValueIfChanged("SecondTransomOffset", value)
            End Set
        End Property
        Public Property FirstMullionOffset As Double?
            Get
                Return GetDoubleValue("FirstMullionOffset")
            End Get
            Set(ByVal value As Double?)
                SetDoubleValueIfChanged("FirstMullionOffset", value)
            End Set
        End Property
        Public Property SecondMullionOffset As Double?
            Get
                Return GetDoubleValue("SecondMullionOffset")
            End Get
            Set(ByVal value As Double?)
                SetDoubleValueIfChanged("SecondMullionOffset", value)
            End Set
        End Property
        Public Property ShapeAspectStyle As IfcShapeAspect
            Get
                ' The referenced row is handed to Factory, which returns a base-typed wrapper; any
                ' result that is not an IfcShapeAspect reads as Nothing instead of failing the
                ' cast.
                Dim obj As Ifc4Base = Factory.GetWrapper(Me.GetReferencedRow("ShapeAspectStyle"))
                If obj IsNot Nothing AndAlso TypeOf obj Is IfcShapeAspect Then
                    Return DirectCast(obj, IfcShapeAspect)
                End If
                Return Nothing
            End Get
            Set(ByVal value As IfcShapeAspect)
                ' Only the wrapper's Row is stored, so value must not be Nothing: reading
                ' value.Row on Nothing throws a NullReferenceException.
                Me.SetReferencedRow("ShapeAspectStyle", value.Row)
            End Set
        End Property
        Public Property LiningOffset As Double?
            Get
                Return GetMeasureValue("LiningOffset")
            End Get
            Set(ByVal value As Double?)
                SetMeasureValueIfChanged("LiningOffset", value)
            End Set
        End Property
        Public Property LiningToPanelOffsetX As Double?
            Get
                Return GetMeasureValue("LiningToPanelOffsetX")
            End Get
            Set(ByVal value As Double?)
                SetMeasureValueIfChanged("LiningToPanelOffsetX", value)
            End Set
        End Property
        Public Property LiningToPanelOffsetY As Double?
            Get
                Return GetMeasureValue("LiningToPanelOffsetY")
            End Get
            Set(ByVal value As Double?)
                SetMeasureValueIfChanged("LiningToPanelOffsetY", value)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Follows the same pattern as IfcWindowLiningProperties, with two string columns, two measure
    ''' columns and one shape-aspect reference.
    ''' </summary>
    Public Class IfcWindowPanelProperties : Inherits IfcPreDefinedPropertySet
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub
        Public Sub New(model As Model)
            MyBase.New(True)
            ' Bound by the literal key "IfcWindowPanelProperties", which must match the table name
            ' in the model.
            Me.SetTable(model.Tables("IfcWindowPanelProperties"), False)
        End Sub
        ''' <summary>
        ''' Enumerated values are kept as plain strings, so whatever text is assigned is passed to
        ''' SetStringValueIfChanged unchanged.
        ''' </summary>
        Public Property OperationType As String
            Get
                Return GetStringValue("OperationType")
            End Get
            Set(ByVal value As String)
                SetStringValueIfChanged("OperationType", value)
            End Set
        End Property
        Public Property PanelPosition As String
            Get
                Return GetStringValue("PanelPosition")
            End Get
            Set(ByVal value As String)
                SetStringValueIfChanged("PanelPosition", value)
            End Set
        End Property
        Public Property FrameDepth As Double?
            Get
                Return GetMeasureValue("FrameDepth")
            End Get
            Set(ByVal value As Double?)
                SetMeasureValueIfChanged("FrameDepth", value)
            End Set
        End Property
        Public Property FrameThickness As Double?
            Get
                Return GetMeasureValue("FrameThickness")
            End Get
            Set(ByVal value As Double?)
                SetMeasureValueIfChanged("FrameThickness", value)
            End Set
        End Property
        Public Property ShapeAspectStyle As IfcShapeAspect
            Get
                Dim obj As Ifc4Base = Factory.GetWrapper(Me.GetReferencedRow("ShapeAspectStyle"))
                If obj IsNot Nothing AndAlso TypeOf obj Is IfcShapeAspect Then
                    Return DirectCast(obj, IfcShapeAspect)
                End If
                Return Nothing
            End Get
            Set(ByVal value As IfcShapeAspect)
                ' Same rule as in the lining class: value must not be Nothing, since its Row is
                ' read to store the reference.
                Me.SetReferencedRow("ShapeAspectStyle", value.Row)
            End Set
        End Property
    End Class
End Namespace
