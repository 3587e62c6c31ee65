' Exposes rows of a data-model table as typed objects for a set of Ifc2x3 entity types, with each
' property reading or writing one named column. Concrete classes have two entry points. One wraps
' an existing Row through the base constructor. The other takes a Model, calls the base Boolean
' constructor with True, and then binds the wrapper to the model table whose name matches the
' class. Scalar properties go through the base Get…Value and Set…ValueIfChanged helpers, and
' reference properties turn the referenced row back into a wrapper through Factory.GetWrapper.
' Protected Boolean constructors let a subclass chain to its parent without the parent choosing a
' table.
Option Explicit On

Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

  '************************************************** IfcAxis2Placement3D
  Public Class IfcAxis2Placement3D
    Inherits IfcPlacement

    ''' <summary>
    ''' Wraps a row that already exists; the row goes straight to the base constructor and no table
    ''' lookup happens.
    ''' </summary>
    Public Sub New(ByVal row As Row)

      MyBase.New(row)

    End Sub
    ''' <summary>
    ''' Chains through the Boolean constructor, so no row reaches the base; the wrapper gets its
    ''' table only from the lookup below.
    ''' </summary>
    Public Sub New(ByVal model As Model)

      MyBase.New(True)

      Dim t As Table = model.Tables("IfcAxis2Placement3D")
      ' The table is picked by the string key, not by the class name, so renaming the class does
      ' not change which table is used.
      SetTable(t, False)

    End Sub
    Public Property Axis As IfcDirection
      Get
        ' GetWrapper may build a wrapper of any type for the referenced row. The TypeOf test
        ' returns Nothing both when there is no wrapper and when it is not an IfcDirection, so
        ' callers cannot tell the two cases apart.
        Dim w = Factory.GetWrapper(GetReferencedRow("Axis"))
        If Not w Is Nothing AndAlso TypeOf w Is IfcDirection Then
          Return DirectCast(w, IfcDirection)
        End If
        Return Nothing
      End Get
      Set(ByVal value As IfcDirection)

        ' value must not be Nothing, because its Row is read before the call.
        SetReferencedRow("Axis", value.Row)
      End Set
    End Property

    Public Property RefDirection As IfcDirection
      Get
        ' Same filtering as Axis: a missing wrapper and a wrapper of another type both yield
        ' Nothing.
        Dim w = Factory.GetWrapper(GetReferencedRow("RefDirection"))
        If Not w Is Nothing AndAlso TypeOf w Is IfcDirection Then
          Return DirectCast(w, IfcDirection)
        End If
        Return Nothing
      End Get
      Set(ByVal value As IfcDirection)

        SetReferencedRow("RefDirection", value.Row)
      End Set
    End Property
  End Class

  '************************************************** IfcBeam
  Public Class IfcBeam
    Inherits IfcBuildingElement

    Public Sub New(ByVal row As Row)

      MyBase.New(row)

    End Sub
    Public Sub New(ByVal model As Model)

      MyBase.New(True)

      Dim t As Table = model.Tables("IfcBeam")
      SetTable(t, False)

    End Sub
  End Class

  '************************************************** IfcBeamType
  Public Class IfcBeamType
    Inherits IfcBuildingElementType

    Public Sub New(ByVal row As Row)

      MyBase.New(row)

    End Sub
    Public Sub New(ByVal model As Model)

      MyBase.New(True)

      Dim t As Table = model.Tables("IfcBeamType")
      SetTable(t, False)

    End Sub
    Public Property PredefinedType As String
      Get
        ' Returns the column's string as stored; no check against a set of allowed values is made
        ' here.
        Return GetStringValue("PredefinedType")
      End Get
      Set(ByVal value As String)

        ' Change handling is left to the IfChanged helper, which every scalar setter in these
        ' wrappers shares.
        SetStringValueIfChanged("PredefinedType", value)
      End Set
    End Property

  End Class

  '************************************************** IfcBezierCurve
  Public Class IfcBezierCurve
    Inherits IfcBSplineCurve

    Public Sub New(ByVal row As Row)

      MyBase.New(row)

    End Sub
    ''' <summary>
    ''' Forwards the flag to the parent without binding a table, leaving the table choice to a
    ''' subclass constructor.
    ''' </summary>
    Protected Sub New(ByVal dummy As Boolean)

      MyBase.New(dummy)

    End Sub
    Public Sub New(ByVal model As Model)

      MyBase.New(True)

      Dim t As Table = model.Tables("IfcBezierCurve")
      SetTable(t, False)

    End Sub
  End Class

  '************************************************** IfcBlobTexture
  Public Class IfcBlobTexture
    Inherits IfcSurfaceTexture

    Public Sub New(ByVal row As Row)

      MyBase.New(row)

    End Sub
    Public Sub New(ByVal model As Model)

      MyBase.New(True)

      Dim t As Table = model.Tables("IfcBlobTexture")
      SetTable(t, False)

    End Sub
    Public Property RasterFormat As String
      Get
        Return GetStringValue("RasterFormat")
      End Get
      Set(ByVal value As String)

        SetStringValueIfChanged("RasterFormat", value)
      End Set
    End Property

    ''' <summary>
    ''' The Nullable type allows a third state besides True and False, and the getter passes on
    ''' whatever GetBooleanValue returns.
    ''' </summary>
    Public Property RasterCode As Nullable(Of Boolean)
      Get
        Return GetBooleanValue("RasterCode")
      End Get
      Set(ByVal value As Nullable(Of Boolean))

        ' The Nullable value is handed to the helper as is, so Nothing is not converted to False
        ' here.
        SetBooleanValueIfChanged("RasterCode", value)
      End Set
    End Property
  End Class

  '************************************************** IfcBlock
  Public Class IfcBlock
    Inherits IfcCsgPrimitive3D

    Public Sub New(ByVal row As Row)

      MyBase.New(row)

    End Sub
    Public Sub New(ByVal model As Model)

      MyBase.New(True)

      Dim t As Table = model.Tables("IfcBlock")
      SetTable(t, False)

    End Sub
  End Class

  '************************************************** IfcBoilerType
  Public Class IfcBoilerType
    Inherits IfcEnergyConversionDeviceType

    Public Sub New(ByVal row As Row)

      MyBase.New(row)

    End Sub
    Public Sub New(ByVal model As Model)

      MyBase.New(True)

      Dim t As Table = model.Tables("IfcBoilerType")
      SetTable(t, False)

    End Sub
    Public Property PredefinedType As String
      Get
        Return GetStringValue("PredefinedType")
      End Get
      Set(ByVal value As String)

        SetStringValueIfChanged("PredefinedType", value)
      End Set
    End Property

  End Class

  '************************************************** IfcBooleanClippingResult
  Public Class IfcBooleanClippingResult
    Inherits IfcBooleanResult

    Public Sub New(ByVal row As Row)

      MyBase.New(row)

    End Sub
    Public Sub New(ByVal model As Model)

      MyBase.New(True)

      ' Reaches the protected Boolean constructor of IfcBooleanResult, so this is the only table
      ' lookup. The inherited Operator and operand properties then read columns of this table.
      Dim t As Table = model.Tables("IfcBooleanClippingResult")
      SetTable(t, False)

    End Sub
  End Class

  '************************************************** IfcBooleanResult
  Public Class IfcBooleanResult
    Inherits IfcGeometricRepresentationItem

    Public Sub New(ByVal row As Row)

      MyBase.New(row)

    End Sub
    Protected Sub New(ByVal dummy As Boolean)

      MyBase.New(dummy)

    End Sub
    Public Sub New(ByVal model As Model)

      MyBase.New(True)

      Dim t As Table = model.Tables("IfcBooleanResult")
      SetTable(t, False)

    End Sub

    ''' <summary>
    ''' The brackets are needed because Operator is a Visual Basic keyword; the column name passed
    ''' to the helpers is the plain string.
    ''' </summary>
    Public Property [Operator] As String
      Get
        Return GetStringValue("Operator")
      End Get
      Set(ByVal value As String)

        SetStringValueIfChanged("Operator", value)
      End Set
    End Property

    ''' <summary>
    ''' Unlike the typed references in IfcAxis2Placement3D, the operands come back as Ifc2x3Base
    ''' with no type filter, so any wrapper the factory builds is returned unchanged.
    ''' </summary>
    Public Property FirstOperand As Ifc2x3Base
      Get
        Return Factory.GetWrapper(GetReferencedRow("FirstOperand"))
      End Get
      Set(ByVal value As Ifc2x3Base)

        ' value must not be Nothing, because its Row is read before the call.
        SetReferencedRow("FirstOperand", value.Row)
      End Set
    End Property

    Public Property SecondOperand As Ifc2x3Base
      Get
        Return Factory.GetWrapper(GetReferencedRow("SecondOperand"))
      End Get
      Set(ByVal value As Ifc2x3Base)

        SetReferencedRow("SecondOperand", value.Row)
      End Set
    End Property
  End Class

  '************************************************** IfcBoundaryCondition
  Public MustInherit Class IfcBoundaryCondition
    Inherits Ifc2x3Base

    ''' <summary>
    ''' Protected because the class is MustInherit; only the condition subclasses wrap a row through
    ''' it.
    ''' </summary>
    Protected Sub New(ByVal row As Row)

      MyBase.New(row)

    End Sub
    ''' <summary>
    ''' Unlike the other Boolean constructors here, this one does not forward the flag, so the
    ''' parent's parameterless constructor runs implicitly.
    ''' </summary>
    Protected Sub New(ByVal dummy As Boolean)

    End Sub
    ''' <summary>
    ''' Shared by the edge, face and node condition wrappers, which add their own stiffness columns
    ''' on top of it.
    ''' </summary>
    Public Property Name As String
      Get
        Return GetStringValue("Name")
      End Get
      Set(ByVal value As String)

        SetStringValueIfChanged("Name", value)
      End Set
    End Property

  End Class

  '************************************************** IfcBoundaryEdgeCondition
  Public Class IfcBoundaryEdgeCondition
    Inherits IfcBoundaryCondition

    Public Sub New(ByVal row As Row)

      MyBase.New(row)

    End Sub
    Public Sub New(ByVal model As Model)

      MyBase.New(True)

      Dim t As Table = model.Tables("IfcBoundaryEdgeCondition")
      SetTable(t, False)

    End Sub
    ''' <summary>
    ''' Declared Nullable so a missing stiffness can be held apart from 0.0; the getter returns
    ''' whatever GetDoubleValue yields.
    ''' </summary>
    Public Property RotationalStiffnessByLengthX As Nullable(Of Double)
      Get
        Return GetDoubleValue("RotationalStiffnessByLengthX")
      End Get
      Set(ByVal value As Nullable(Of Double))

        SetDoubleValueIfChanged("RotationalStiffnessByLengthX", value)
      End Set
    End Property

    Public Property RotationalStiffnessByLengthY As Nullable(Of Double)
      Get
        Return GetDoubleValue("RotationalStiffnessByLengthY")
      End Get
      Set(ByVal value As Nullable(Of Double))

        SetDoubleValueIfChanged("RotationalStiffnessByLengthY", value)
      End Set
    End Property

    Public Property RotationalStiffnessByLengthZ As Nullable(Of Double)
      Get
        Return GetDoubleValue("RotationalStiffnessByLengthZ")
      End Get
      Set(ByVal value As Nullable(Of Double))

        SetDoubleValueIfChanged("RotationalStiffnessByLengthZ", value)
      End Set
    End Property
  End Class

  '************************************************** IfcBoundaryFaceCondition
  Public Class IfcBoundaryFaceCondition
    Inherits IfcBoundaryCondition

    Public Sub New(ByVal row As Row)

      MyBase.New(row)

    End Sub
    Public Sub New(ByVal model As Model)

      MyBase.New(True)

      ' Adds no columns of its own, so Name from IfcBoundaryCondition is the only property this
      ' wrapper exposes.
      Dim t As Table = model.Tables("IfcBoundaryFaceCondition")
      SetTable(t, False)

    End Sub
  End Class

  '************************************************** IfcBoundaryNodeCondition
  Public Class IfcBoundaryNodeCondition
    Inherits IfcBoundaryCondition

    Public Sub New(ByVal row As Row)

      MyBase.New(row)

    End Sub
    ''' <summary>
    ''' Lets IfcBoundaryNodeConditionWarping chain through this class without binding the
    ''' IfcBoundaryNodeCondition table before it picks its own.
    ''' </summary>
    Protected Sub New(ByVal dummy As Boolean)

      MyBase.New(dummy)

    End Sub
    Public Sub New(ByVal model As Model)

      MyBase.New(True)

      Dim t As Table = model.Tables("IfcBoundaryNodeCondition")
      SetTable(t, False)

    End Sub
    Public Property RotationalStiffnessX As Nullable(Of Double)
      Get
        Return GetDoubleValue("RotationalStiffnessX")
      End Get
      Set(ByVal value As Nullable(Of Double))

        SetDoubleValueIfChanged("RotationalStiffnessX", value)
      End Set
    End Property

    Public Property RotationalStiffnessY As Nullable(Of Double)
      Get
        Return GetDoubleValue("RotationalStiffnessY")
      End Get
      Set(ByVal value As Nullable(Of Double))

        SetDoubleValueIfChanged("RotationalStiffnessY", value)
      End Set
    End Property

    Public Property RotationalStiffnessZ As Nullable(Of Double)
      Get
        Return GetDoubleValue("RotationalStiffnessZ")
      End Get
      Set(ByVal value As Nullable(Of Double))

        SetDoubleValueIfChanged("RotationalStiffnessZ", value)
      End Set
    End Property
  End Class

  '************************************************** IfcBoundaryNodeConditionWarping
  Public Class IfcBoundaryNodeConditionWarping
    Inherits IfcBoundaryNodeCondition

    Public Sub New(ByVal row As Row)

      MyBase.New(row)

    End Sub
    Public Sub New(ByVal model As Model)

      ' Goes through the Boolean constructors of IfcBoundaryNodeCondition and
      ' IfcBoundaryCondition, neither of which looks up a table, so the lookup below is the only
      ' one.
      MyBase.New(True)

      Dim t As Table = model.Tables("IfcBoundaryNodeConditionWarping")
      SetTable(t, False)

    End Sub
    ''' <summary>
    ''' Adds the warping column to the three rotational stiffnesses inherited from
    ''' IfcBoundaryNodeCondition.
    ''' </summary>
    Public Property WarpingStiffness As Nullable(Of Double)
      Get
        Return GetDoubleValue("WarpingStiffness")
      End Get
      Set(ByVal value As Nullable(Of Double))

        SetDoubleValueIfChanged("WarpingStiffness", value)
      End Set
    End Property
  End Class

  '************************************************** IfcBoundedCurve
  Public MustInherit Class IfcBoundedCurve
    Inherits IfcCurve

    ''' <summary>
    ''' Both constructors are protected because the class is MustInherit; each subclass uses either
    ''' the row path or the Boolean path.
    ''' </summary>
    Protected Sub New(ByVal row As Row)

      MyBase.New(row)

    End Sub
    Protected Sub New(ByVal dummy As Boolean)

      MyBase.New(dummy)

    End Sub
  End Class

  '************************************************** IfcBoundedSurface
  Public Class IfcBoundedSurface
    Inherits IfcSurface

    Public Sub New(ByVal row As Row)

      MyBase.New(row)

    End Sub
    ''' <summary>
    ''' Lets subclasses create a new instance without this class binding the IfcBoundedSurface table
    ''' first.
    ''' </summary>
    Protected Sub New(ByVal dummy As Boolean)

      MyBase.New(dummy)

    End Sub
    Public Sub New(ByVal model As Model)

      MyBase.New(True)

      Dim t As Table = model.Tables("IfcBoundedSurface")
      SetTable(t, False)

    End Sub
  End Class

End Namespace
