Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4


    ''' <summary>
    ''' Defined in IFC4:
    ''' </summary>
    Partial Public Class IfcSurfaceOfLinearExtrusion : Inherits IfcSweptSurface

#Region "Constructor"

        '''<summary>
        '''Internal constructor - to be used only for wrapping row of the table.
        '''</summary>
        '''<param name="row">Row which should be wrapped.</param>
        Public Sub New(row As Row)
            ' Wraps an existing row. No table lookup happens here, so the row already determines
            ' the table.
            MyBase.New(row)
        End Sub

        '''<summary>
        '''Constructor for creating new  IfcSurfaceOfLinearExtrusion entity.
        '''</summary>
        Public Sub New(model As Model)
            ' The base is built with the dummy flag first, so no row is bound yet. The table is
            ' attached only after the base constructor returns.
            MyBase.New(True)
            ' The table key is a plain string that must match the IFC entity name exactly.
            ' Renaming the class does not update it.
            Dim table As Table = model.Tables("IfcSurfaceOfLinearExtrusion")
            SetTable(table, False)
        End Sub

#End Region

#Region "Attributes"

        '''<summary>
        '''Get (wrapped)row stored in referenced row of attribute ExtrudedDirection
        '''</summary>
        Public Property ExtrudedDirection As IfcDirection
            Get
                ' TryCast yields Nothing when the referenced row wraps some type other than
                ' IfcDirection. Callers must check for Nothing instead of expecting a cast error.
                Return TryCast(Factory.GetWrapper(Me.GetReferencedRow("ExtrudedDirection")), IfcDirection)
            End Get
            Set
                ' value must not be Nothing, because value.Row is read before anything is stored.
                SetReferencedRow("ExtrudedDirection", value.Row)  'Set row reference of value to attribute.
            End Set
        End Property

        '''<summary>
        '''Get value of attribute Depth
        '''</summary>
        Public Property Depth As Double?
            Get
                ' Depth is read as a measure value, not through GetDoubleValue as
                ' ShearReinforcement is.
                Return MyBase.GetMeasureValue("Depth")
            End Get
            Set
                MyBase.SetMeasureValueIfChanged("Depth", value)
            End Set
        End Property

#End Region

    End Class

    ''' <summary>
    ''' Defined in IFC4:
    ''' </summary>
    Partial Public Class IfcSurfaceOfRevolution : Inherits IfcSweptSurface

#Region "Constructor"

        '''<summary>
        '''Internal constructor - to be used only for wrapping row of the table.
        '''</summary>
        '''<param name="row">Row which should be wrapped.</param>
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        '''<summary>
        '''Constructor for creating new  IfcSurfaceOfRevolution entity.
        '''</summary>
        Public Sub New(model As Model)
            MyBase.New(True)
            ' Key must match the entity name, as in the other model constructors.
            Dim table As Table = model.Tables("IfcSurfaceOfRevolution")
            SetTable(table, False)
        End Sub

#End Region

#Region "Attributes"

        '''<summary>
        '''Get (wrapped)row stored in referenced row of attribute AxisPosition
        '''</summary>
        Public Property AxisPosition As IfcAxis1Placement
            Get
                ' Nothing when the reference wraps something other than IfcAxis1Placement.
                Return TryCast(Factory.GetWrapper(Me.GetReferencedRow("AxisPosition")), IfcAxis1Placement)
            End Get
            Set
                ' value must not be Nothing, because value.Row is read directly.
                SetReferencedRow("AxisPosition", value.Row)  'Set row reference of value to attribute.
            End Set
        End Property

#End Region

    End Class

    ''' <summary>
    ''' Defined in IFC4:
    ''' </summary>
    Partial Public Class IfcSurfaceReinforcementArea : Inherits IfcStructuralLoadOrResult

#Region "Constructor"

        '''<summary>
        '''Internal constructor - to be used only for wrapping row of the table.
        '''</summary>
        '''<param name="row">Row which should be wrapped.</param>
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        '''<summary>
        '''Constructor for creating new  IfcSurfaceReinforcementArea entity.
        '''</summary>
        Public Sub New(model As Model)
            MyBase.New(True)
            ' Key must match the entity name, as in the other model constructors.
            Dim table As Table = model.Tables("IfcSurfaceReinforcementArea")
            SetTable(table, False)
        End Sub

#End Region

#Region "Attributes"

        '''<summary>
        '''Get value of attribute SurfaceReinforcement1
        '''</summary>
        Public Property SurfaceReinforcement1 As List(Of Double)
            Get
                ' Two reinforcement lists are held separately, one under SurfaceReinforcement1 and
                ' one under SurfaceReinforcement2.
                Return MyBase.GetMeasureValueList("SurfaceReinforcement1")
            End Get
            Set
                ' Stores the given list as a whole under SurfaceReinforcement1.
                MyBase.SetMeasureValueList("SurfaceReinforcement1", value)
            End Set
        End Property

        '''<summary>
        '''Get value of attribute SurfaceReinforcement2
        '''</summary>
        Public Property SurfaceReinforcement2 As List(Of Double)
            Get
                Return MyBase.GetMeasureValueList("SurfaceReinforcement2")
            End Get
            Set
                MyBase.SetMeasureValueList("SurfaceReinforcement2", value)
            End Set
        End Property

        '''<summary>
        '''Get value of attribute ShearReinforcement
        '''</summary>
        Public Property ShearReinforcement As Double?
            Get
                Return MyBase.GetDoubleValue("ShearReinforcement")
            End Get
            Set
                MyBase.SetDoubleValueIfChanged("ShearReinforcement", value)
            End Set
        End Property

#End Region

    End Class

    ''' <summary>
    ''' Defined in IFC4:
    ''' </summary>
    Partial Public Class IfcSurfaceStyle : Inherits IfcPresentationStyle

#Region "Constructor"

        '''<summary>
        '''Internal constructor - to be used only for wrapping row of the table.
        '''</summary>
        '''<param name="row">Row which should be wrapped.</param>
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        '''<summary>
        '''Constructor for creating new  IfcSurfaceStyle entity.
        '''</summary>
        Public Sub New(model As Model)
            MyBase.New(True)
            ' Key must match the entity name, as in the other model constructors.
            Dim table As Table = model.Tables("IfcSurfaceStyle")
            SetTable(table, False)
        End Sub

#End Region

#Region "Attributes"

        '''<summary>
        '''Get value of attribute Side
        '''</summary>
        Public Property Side As String
            Get
                Return MyBase.GetStringValue("Side")
            End Get
            Set
                MyBase.SetStringValueIfChanged("Side", value)
            End Set
        End Property

        '''<summary>
        '''Get rows stored in referenced rows of attribute Styles
        '''</summary>
        Public Property Styles As List(Of Ifc4Base)
            Get
                Dim result As New List(Of Ifc4Base)
                Dim relatedRows As List(Of Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row) = Me.GetReferencedRowList("Styles")
                If (relatedRows IsNot Nothing) Then
                    If (relatedRows.Count > 0) Then

                        For Each relatedRow As Row In relatedRows
                            ' Rows the factory cannot wrap are skipped rather than added as
                            ' Nothing. A stored list of 3 rows where one has no wrapper comes back
                            ' with 2 items.
                            Dim wrapper As Ifc4Base = Factory.GetWrapper(relatedRow)
                            If (wrapper IsNot Nothing) Then
                                result.Add(wrapper)
                            End If
                        Next
                    End If
                End If
                ' Always a new list, never Nothing. It is empty when the attribute holds no rows.
                Return result
            End Get
            Set
                Dim rowList As New List(Of Row)
                ' Replaces the whole Styles reference list in the given order. An empty list
                ' stores an empty row list. value and each of its items must not be Nothing,
                ' because both are dereferenced here.
                For Each entity As Ifc4Base In value
                    rowList.Add(entity.Row)
                Next
                SetReferencedRowList("Styles", rowList)  'Set row reference of value to attribute.
            End Set
        End Property

#End Region

    End Class

    ''' <summary>
    ''' Defined in IFC4:
    ''' </summary>
    Partial Public Class IfcSurfaceStyleLighting : Inherits IfcPresentationItem

#Region "Constructor"

        '''<summary>
        '''Internal constructor - to be used only for wrapping row of the table.
        '''</summary>
        '''<param name="row">Row which should be wrapped.</param>
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        '''<summary>
        '''Constructor for creating new  IfcSurfaceStyleLighting entity.
        '''</summary>
        Public Sub New(model As Model)
            MyBase.New(True)
            ' Key must match the entity name, as in the other model constructors.
            Dim table As Table = model.Tables("IfcSurfaceStyleLighting")
            SetTable(table, False)
        End Sub

#End Region

#Region "Attributes"

        '''<summary>
        '''Get (wrapped)row stored in referenced row of attribute DiffuseTransmissionColour
        '''</summary>
        Public Property DiffuseTransmissionColour As IfcColourRgb
            Get
                ' Nothing when the reference wraps something other than IfcColourRgb. The same
                ' applies to the other colour getters of this class.
                Return TryCast(Factory.GetWrapper(Me.GetReferencedRow("DiffuseTransmissionColour")), IfcColourRgb)
            End Get
            Set
                ' value must not be Nothing. This holds for all four colour setters of this class.
                SetReferencedRow("DiffuseTransmissionColour", value.Row)  'Set row reference of value to attribute.
            End Set
        End Property

        '''<summary>
        '''Get (wrapped)row stored in referenced row of attribute DiffuseReflectionColour
        '''</summary>
        Public Property DiffuseReflectionColour As IfcColourRgb
            Get
                Return TryCast(Factory.GetWrapper(Me.GetReferencedRow("DiffuseReflectionColour")), IfcColourRgb)
            End Get
            Set
                SetReferencedRow("DiffuseReflectionColour", value.Row)  'Set row reference of value to attribute.
            End Set
        End Property

        '''<summary>
        '''Get (wrapped)row stored in referenced row of attribute TransmissionColour
        '''</summary>
        Public Property TransmissionColour As IfcColourRgb
            Get
                Return TryCast(Factory.GetWrapper(Me.GetReferencedRow("TransmissionColour")), IfcColourRgb)
            End Get
            Set
                SetReferencedRow("TransmissionColour", value.Row)  'Set row reference of value to attribute.
            End Set
        End Property

        '''<summary>
        '''Get (wrapped)row stored in referenced row of attribute ReflectanceColour
        '''</summary>
        Public Property ReflectanceColour As IfcColourRgb
            Get
                Return TryCast(Factory.GetWrapper(Me.GetReferencedRow("ReflectanceColour")), IfcColourRgb)
            End Get
            Set
                SetReferencedRow("ReflectanceColour", value.Row)  'Set row reference of value to attribute.
            End Set
        End Property

#End Region

    End Class

    ''' <summary>
    ''' Defined in IFC4:
    ''' </summary>
    Partial Public Class IfcSurfaceStyleRefraction : Inherits IfcPresentationItem

#Region "Constructor"

        '''<summary>
        '''Internal constructor - to be used only for wrapping row of the table.
        '''</summary>
        '''<param name="row">Row which should be wrapped.</param>
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        '''<summary>
        '''Constructor for creating new  IfcSurfaceStyleRefraction entity.
        '''</summary>
        Public Sub New(model As Model)
            MyBase.New(True)
            ' Key must match the entity name, as in the other model constructors.
            Dim table As Table = model.Tables("IfcSurfaceStyleRefraction")
            SetTable(table, False)
        End Sub

#End Region

#Region "Attributes"

        '''<summary>
        '''Get value of attribute RefractionIndex
        '''</summary>
        Public Property RefractionIndex As Double?
            Get
                Return MyBase.GetDoubleValue("RefractionIndex")
            End Get
            Set
                MyBase.SetDoubleValueIfChanged("RefractionIndex", value)
            End Set
        End Property

        '''<summary>
        '''Get value of attribute DispersionFactor
        '''</summary>
        Public Property DispersionFactor As Double?
            Get
                Return MyBase.GetDoubleValue("DispersionFactor")
            End Get
            Set
                MyBase.SetDoubleValueIfChanged("DispersionFactor", value)
            End Set
        End Property

#End Region

    End Class

    ''' <summary>
    ''' Defined in IFC4:
    ''' </summary>
    Partial Public Class IfcSurfaceStyleRendering : Inherits IfcSurfaceStyleShading

#Region "Constructor"

        '''<summary>
        '''Internal constructor - to be used only for wrapping row of the table.
        '''</summary>
        '''<param name="row">Row which should be wrapped.</param>
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        '''<summary>
        '''Constructor for creating new  IfcSurfaceStyleRendering entity.
        '''</summary>
        Public Sub New(model As Model)
            ' MyBase.New(True) here resolves to the protected IfcSurfaceStyleShading(dummy)
            ' constructor, not IfcSurfaceStyleShading(model). Only the IfcSurfaceStyleRendering
            ' table is set below. Chaining to the model constructor instead would bind the Shading
            ' table first.
            MyBase.New(True)
            Dim table As Table = model.Tables("IfcSurfaceStyleRendering")
            SetTable(table, False)
        End Sub

#End Region

#Region "Attributes"

        '''<summary>
        '''Get value of attribute ReflectanceMethod
        '''</summary>
        Public Property ReflectanceMethod As String
            Get
                Return MyBase.GetStringValue("ReflectanceMethod")
            End Get
            Set
                MyBase.SetStringValueIfChanged("ReflectanceMethod", value)
            End Set
        End Property

#End Region

    End Class

    ''' <summary>
    ''' Defined in IFC4:
    ''' </summary>
    Partial Public Class IfcSurfaceStyleShading : Inherits IfcPresentationItem

#Region "Constructor"

        '''<summary>
        '''Internal constructor - to be used only for wrapping row of the table.
        '''</summary>
        '''<param name="row">Row which should be wrapped.</param>
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' Lets subclasses such as IfcSurfaceStyleRendering chain up without binding to the
        ''' IfcSurfaceStyleShading table. It only passes the flag on and never calls SetTable, so
        ''' the subclass must set its own table.
        ''' </summary>
        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub

        '''<summary>
        '''Constructor for creating new  IfcSurfaceStyleShading entity.
        '''</summary>
        Public Sub New(model As Model)
            MyBase.New(True)
            ' Reached only by direct creation of an IfcSurfaceStyleShading. Subclasses use the
            ' dummy constructor.
            Dim table As Table = model.Tables("IfcSurfaceStyleShading")
            SetTable(table, False)
        End Sub

#End Region

#Region "Attributes"

        '''<summary>
        '''Get (wrapped)row stored in referenced row of attribute SurfaceColour
        '''</summary>
        Public Property SurfaceColour As IfcColourRgb
            Get
                ' Nothing when the reference wraps something other than IfcColourRgb.
                Return TryCast(Factory.GetWrapper(Me.GetReferencedRow("SurfaceColour")), IfcColourRgb)
            End Get
            Set
                ' value must not be Nothing, because value.Row is read directly.
                SetReferencedRow("SurfaceColour", value.Row)  'Set row reference of value to attribute.
            End Set
        End Property

        '''<summary>
        '''Get value of attribute Transparency
        '''</summary>
        Public Property Transparency As Double?
            Get
                Return MyBase.GetDoubleValue("Transparency")
            End Get
            Set
                MyBase.SetDoubleValueIfChanged("Transparency", value)
            End Set
        End Property

#End Region

    End Class

    ''' <summary>
    ''' Defined in IFC4:
    ''' </summary>
    Partial Public Class IfcSurfaceStyleWithTextures : Inherits IfcPresentationItem

#Region "Constructor"

        '''<summary>
        '''Internal constructor - to be used only for wrapping row of the table.
        '''</summary>
        '''<param name="row">Row which should be wrapped.</param>
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub

        '''<summary>
        '''Constructor for creating new  IfcSurfaceStyleWithTextures entity.
        '''</summary>
        Public Sub New(model As Model)
            MyBase.New(True)
            ' Key must match the entity name, as in the other model constructors.
            Dim table As Table = model.Tables("IfcSurfaceStyleWithTextures")
            SetTable(table, False)
        End Sub

#End Region

#Region "Attributes"

        '''<summary>
        '''Get rows stored in referenced rows of attribute Textures
        '''</summary>
        Public Property Textures As List(Of IfcSurfaceTexture)
            Get
                Dim result As New List(Of IfcSurfaceTexture)
                Dim relatedRows As List(Of Belritro.Simplebim.Developer.Core.DataCube.DataModel.Row) = Me.GetReferencedRowList("Textures")
                If (relatedRows IsNot Nothing) Then
                    If (relatedRows.Count > 0) Then

                        For Each relatedRow As Row In relatedRows
                            Dim wrapper As Ifc4Base = Factory.GetWrapper(relatedRow)
                            ' Rows whose wrapper is Nothing or not an IfcSurfaceTexture are
                            ' silently dropped. The result can therefore be shorter than the
                            ' stored reference list, and its indexes need not match the stored
                            ' positions.
                            If (wrapper IsNot Nothing) AndAlso (TypeOf wrapper Is IfcSurfaceTexture) Then
                                result.Add(DirectCast(wrapper, IfcSurfaceTexture))
                            End If
                        Next
                    End If
                End If
                ' Always a new list, never Nothing. It is empty when no row wraps as an
                ' IfcSurfaceTexture.
                Return result
            End Get
            Set
                Dim rowList As New List(Of Row)
                ' Replaces the whole Textures reference list in the given order. value and each of
                ' its items must not be Nothing, because entity.Row is read directly.
                For Each entity As IfcSurfaceTexture In value
                    rowList.Add(entity.Row)
                Next
                SetReferencedRowList("Textures", rowList)  'Set row reference of value to attribute.
            End Set
        End Property

#End Region

    End Class

    ''' <summary>
    ''' Defined in IFC4:
    ''' </summary>
    Partial Public MustInherit Class IfcSurfaceTexture : Inherits IfcPresentationItem

#Region "Constructor"

        '''<summary>
        '''Internal constructor - to be used only for wrapping row of the table.
        '''</summary>
        '''<param name="row">Row which should be wrapped.</param>
        Protected Sub New(row As Row)
            ' Protected, so a row can be wrapped only through a concrete subclass.
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' IfcSurfaceTexture is MustInherit and both constructors are protected, so only a concrete
        ''' subclass can create or wrap one. The subclass chains here with True and then sets its
        ''' own table.
        ''' </summary>
        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub

#End Region

#Region "Attributes"

        '''<summary>
        '''Get value of attribute RepeatS
        '''</summary>
        Public Property RepeatS As Boolean?
            Get
                Return MyBase.GetBooleanValue("RepeatS")
            End Get
            Set
                MyBase.SetBooleanValueIfChanged("RepeatS", value)
            End Set
        End Property

        '''<summary>
        '''Get value of attribute RepeatT
        '''</summary>
        Public Property RepeatT As Boolean?
            Get
                Return MyBase.GetBooleanValue("RepeatT")
            End Get
            Set
                MyBase.SetBooleanValueIfChanged("RepeatT", value)
            End Set
        End Property

        '''<summary>
        '''Get value of attribute Mode
        '''</summary>
        Public Property Mode As String
            Get
                Return MyBase.GetStringValue("Mode")
            End Get
            Set
                MyBase.SetStringValueIfChanged("Mode", value)
            End Set
        End Property

        '''<summary>
        '''Get (wrapped)row stored in referenced row of attribute TextureTransform
        '''</summary>
        Public Property TextureTransform As IfcCartesianTransformationOperator2D
            Get
                ' Nothing when the reference wraps something other than
                ' IfcCartesianTransformationOperator2D.
                Return TryCast(Factory.GetWrapper(Me.GetReferencedRow("TextureTransform")), IfcCartesianTransformationOperator2D)
            End Get
            Set
                ' value must not be Nothing, because value.Row is read directly.
                SetReferencedRow("TextureTransform", value.Row)  'Set row reference of value to attribute.
            End Set
        End Property

#End Region

    End Class


End Namespace
