' Wraps rows of a DataCube model as typed objects for structural IFC entities (actions,
' connections, members, reactions, loads and load groups), each class bound to its own table. An
' instance is built in one of two ways: around an existing Row, or from a Model, where the base is
' created through the dummy-flag constructor and the class then looks up its table by TableCode
' and attaches it with SetTable. Scalar properties read and write columns through the inherited
' Get/Set value helpers. Reference properties store rows and turn them back into typed wrappers
' through Factory.GetWrapper, dropping anything of the wrong type.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

  Partial Public Class IfcStructuralCurveAction
    Inherits IfcStructuralAction

    ''' <summary>
    ''' Wraps an existing row; the base classes receive the row unchanged.
    ''' </summary>
    Public Sub New(row As DataCube.DataModel.Row)
      MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Needed by IfcStructuralLinearAction, whose model constructor calls MyBase.New(True); the
    ''' flag is passed straight up the chain.
    ''' </summary>
    Protected Sub New(dummy As Boolean)
      MyBase.New(dummy)
    End Sub

    ''' <summary>
    ''' Calls the dummy-flag constructor rather than the row one, then binds this class's own table,
    ''' so the instance is tied to the table named by IfcStructuralCurveAction.TableCode.
    ''' </summary>
    Public Sub New(model As DataCube.DataModel.Model)
      MyBase.New(True)
      Dim table As Table
      table = model.Tables.Item(Ifc4.IfcStructuralCurveAction.TableCode)
      SetTable(table, False)
    End Sub

    Public Property ProjectedOrTrue() As String
      Get
        Return GetStringValue(IfcStructuralCurveAction.Properties.ProjectedOrTrue)
      End Get
      Set(value As String)
        SetStringValueIfChanged(IfcStructuralCurveAction.Properties.ProjectedOrTrue, value)
      End Set
    End Property

    ''' <summary>
    ''' Overloads hides any inherited PredefinedType with the same signature, so callers holding
    ''' this type read this class's PredefinedType column.
    ''' </summary>
    Public Overloads Property PredefinedType() As String
      Get
        Return GetStringValue(IfcStructuralCurveAction.Properties.PredefinedType)
      End Get
      Set(value As String)
        SetStringValueIfChanged(IfcStructuralCurveAction.Properties.PredefinedType, value)
      End Set
    End Property

  End Class

  Partial Public Class IfcStructuralCurveConnection
    Inherits IfcStructuralConnection

    Public Sub New(row As DataCube.DataModel.Row)
      MyBase.New(row)
    End Sub

    Public Sub New(model As DataCube.DataModel.Model)
      MyBase.New(True)
      Dim table As Table
      table = model.Tables.Item(Ifc4.IfcStructuralCurveConnection.TableCode)
      SetTable(table, False)
    End Sub

    Public Property Axis() As Ifc4.IfcDirection
      Get
        Dim o As Ifc4.IfcDirection
        ' The stored reference is rewrapped on each read, so the getter gives a wrapper for the
        ' row rather than a cached object.
        Dim s As Ifc4Base = Factory.GetWrapper(GetReferencedRow(IfcStructuralCurveConnection.Properties.Axis))
        ' A referenced row whose wrapper is not an IfcDirection yields Nothing, the same as a
        ' missing reference, so callers cannot tell the two cases apart.
        If s IsNot Nothing AndAlso TypeOf s Is Ifc4.IfcDirection Then
          o = CType(s, Ifc4.IfcDirection)
        Else
          o = Nothing
        End If
        Return o
      End Get
      Set(value As Ifc4.IfcDirection)
        ' value must not be Nothing, because its Row is read directly; the reference stores the
        ' row, not the wrapper.
        SetReferencedRow(IfcStructuralCurveConnection.Properties.Axis, value.Row)
      End Set
    End Property

  End Class

  Partial Public Class IfcStructuralCurveMember
    Inherits IfcStructuralMember

    Public Sub New(row As DataCube.DataModel.Row)
      MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Kept because IfcStructuralCurveMemberVarying calls MyBase.New(True) and must not go through
    ''' the model constructor here, which would bind the wrong table.
    ''' </summary>
    Protected Sub New(dummy As Boolean)
      MyBase.New(dummy)
    End Sub

    Public Sub New(model As DataCube.DataModel.Model)
      MyBase.New(True)
      Dim table As Table
      table = model.Tables.Item(Ifc4.IfcStructuralCurveMember.TableCode)
      SetTable(table, False)
    End Sub

    ''' <summary>
    ''' As in IfcStructuralCurveAction, Overloads hides any inherited member of the same signature.
    ''' </summary>
    Public Overloads Property PredefinedType() As String
      Get
        Return GetStringValue(IfcStructuralCurveMember.Properties.PredefinedType)
      End Get
      Set(value As String)
        SetStringValueIfChanged(IfcStructuralCurveMember.Properties.PredefinedType, value)
      End Set
    End Property

    ''' <summary>
    ''' Follows the same wrap-and-type-check path as IfcStructuralCurveConnection.Axis, and the
    ''' setter has the same non-Nothing precondition.
    ''' </summary>
    Public Property Axis() As Ifc4.IfcDirection
      Get
        Dim o As Ifc4.IfcDirection
        Dim s As Ifc4Base = Factory.GetWrapper(GetReferencedRow(IfcStructuralCurveMember.Properties.Axis))
        If s IsNot Nothing AndAlso TypeOf s Is Ifc4.IfcDirection Then
          o = CType(s, Ifc4.IfcDirection)
        Else
          o = Nothing
        End If
        Return o
      End Get
      Set(value As Ifc4.IfcDirection)
        SetReferencedRow(IfcStructuralCurveMember.Properties.Axis, value.Row)
      End Set
    End Property

  End Class

  Partial Public Class IfcStructuralCurveMemberVarying
    Inherits IfcStructuralCurveMember

    Public Sub New(row As DataCube.DataModel.Row)
      MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Passing True to the base skips IfcStructuralCurveMember's model constructor, so the table
    ''' looked up here is the one for IfcStructuralCurveMemberVarying, not the parent's.
    ''' </summary>
    Public Sub New(model As DataCube.DataModel.Model)
      MyBase.New(True)
      Dim table As Table
      table = model.Tables.Item(Ifc4.IfcStructuralCurveMemberVarying.TableCode)
      SetTable(table, False)
    End Sub

  End Class

  Partial Public Class IfcStructuralCurveReaction
    Inherits IfcStructuralReaction

    Public Sub New(row As DataCube.DataModel.Row)
      MyBase.New(row)
    End Sub

    Public Sub New(model As DataCube.DataModel.Model)
      MyBase.New(True)
      Dim table As Table
      table = model.Tables.Item(Ifc4.IfcStructuralCurveReaction.TableCode)
      SetTable(table, False)
    End Sub

    ''' <summary>
    ''' No Overloads here, unlike the curve action and curve member versions of this property.
    ''' </summary>
    Public Property PredefinedType() As String
      Get
        Return GetStringValue(IfcStructuralCurveReaction.Properties.PredefinedType)
      End Get
      Set(value As String)
        SetStringValueIfChanged(IfcStructuralCurveReaction.Properties.PredefinedType, value)
      End Set
    End Property
  End Class

  ''' <summary>
  ''' Cannot be created directly; both constructors are Protected, so only derived classes can build
  ''' it, either from a row or through the dummy flag.
  ''' </summary>
  Public MustInherit Class IfcStructuralItem
    Inherits IfcProduct

    Protected Sub New(row As DataCube.DataModel.Row)
      MyBase.New(row)
    End Sub

    Protected Sub New(dummy As Boolean)
      MyBase.New(dummy)
    End Sub
  End Class

  Partial Public Class IfcStructuralLinearAction
    Inherits IfcStructuralCurveAction

    Public Sub New(row As DataCube.DataModel.Row)
      MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Passes True up to IfcStructuralCurveAction's protected dummy constructor, then binds the
    ''' linear-action table.
    ''' </summary>
    Public Sub New(model As DataCube.DataModel.Model)
      MyBase.New(True)
      Dim table As Table
      table = model.Tables.Item(Ifc4.IfcStructuralLinearAction.TableCode)
      SetTable(table, False)
    End Sub

  End Class

  Partial Public MustInherit Class IfcStructuralLoad
    Inherits Ifc4Base

    Protected Sub New(row As DataCube.DataModel.Row)
      MyBase.New(row)
    End Sub

    Protected Sub New(dummy As Boolean)
    End Sub

    ''' <summary>
    ''' Inherited by every load class below, including IfcStructuralLoadConfiguration and
    ''' IfcStructuralLoadOrResult.
    ''' </summary>
    Public Property Name() As String
      Get
        Return GetStringValue(IfcStructuralLoad.Properties.Name)
      End Get
      Set(value As String)
        SetStringValueIfChanged(IfcStructuralLoad.Properties.Name, value)
      End Set
    End Property

  End Class

  Partial Public Class IfcStructuralLoadCase
    Inherits IfcStructuralLoadGroup

    Public Sub New(row As DataCube.DataModel.Row)
      MyBase.New(row)
    End Sub

    Public Sub New(model As DataCube.DataModel.Model)
      MyBase.New(True)
      Dim table As Table
      table = model.Tables.Item(Ifc4.IfcStructuralLoadCase.TableCode)
      SetTable(table, False)
    End Sub

    ''' <summary>
    ''' Read and written as a whole list; changing the returned list's items is only stored once the
    ''' list is assigned back through the setter.
    ''' </summary>
    Public Property SelfWeightCoefficients() As List(Of Double)
      Get
        Return GetDoubleValueList(IfcStructuralLoadCase.Properties.SelfWeightCoefficients)
      End Get
      Set(value As List(Of Double))
        SetDoubleValueList(IfcStructuralLoadCase.Properties.SelfWeightCoefficients, value)
      End Set
    End Property

  End Class

  Partial Public Class IfcStructuralLoadConfiguration
    Inherits IfcStructuralLoad

    Public Sub New(row As DataCube.DataModel.Row)
      MyBase.New(row)
    End Sub

    Public Sub New(model As DataCube.DataModel.Model)
      MyBase.New(True)
      Dim table As Table
      table = model.Tables.Item(Ifc4.IfcStructuralLoadConfiguration.TableCode)
      SetTable(table, False)
    End Sub

    Public Property Values() As List(Of IfcStructuralLoadOrResult)
      Get
        ' The getter always returns a list, never Nothing; it is empty when no rows are
        ' referenced.
        Dim o As New List(Of IfcStructuralLoadOrResult)
        Dim s As List(Of DataCube.DataModel.Row) = GetReferencedRowList(IfcStructuralLoadConfiguration.Properties.Values)
        Dim w As Ifc4Base
        If s IsNot Nothing AndAlso s.Count > 0 Then
          For Each x As DataCube.DataModel.Row In s
            w = Factory.GetWrapper(x)
            ' Rows whose wrapper is missing or of another type are skipped silently. For example,
            ' three referenced rows where one wraps a non-load entity give a list of two, so the
            ' result count can be lower than the stored count.
            If w IsNot Nothing AndAlso TypeOf w Is IfcStructuralLoadOrResult Then
              o.Add(CType(w, IfcStructuralLoadOrResult))
            End If
          Next
        End If
        Return o
      End Get
      Set(value As List(Of IfcStructuralLoadOrResult))
        ' value must not be Nothing and no item may be Nothing, since each item's Row is read.
        ' Order is kept, so position i here matches position i in Locations as the caller built
        ' them.
        Dim o As New List(Of DataCube.DataModel.Row)
        For Each w As IfcStructuralLoadOrResult In value
          o.Add(w.Row)
        Next
        SetReferencedRowList(IfcStructuralLoadConfiguration.Properties.Values, o)
      End Set
    End Property

    ''' <summary>
    ''' Uses the measure-list helpers rather than the plain double-list helpers used for
    ''' SelfWeightCoefficients; keep them when changing this property.
    ''' </summary>
    Public Property Locations() As List(Of Double)
      Get
        Return GetMeasureValueList(IfcStructuralLoadConfiguration.Properties.Locations)
      End Get
      Set(value As List(Of Double))
        SetMeasureValueList(IfcStructuralLoadConfiguration.Properties.Locations, value)
      End Set
    End Property

  End Class

  Partial Public Class IfcStructuralLoadGroup
    Inherits IfcGroup

    Public Sub New(row As DataCube.DataModel.Row)
      MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Kept for IfcStructuralLoadCase, whose model constructor calls MyBase.New(True) so that it
    ''' binds its own table instead of the load-group table.
    ''' </summary>
    Protected Sub New(dummy As Boolean)
      MyBase.New(dummy)
    End Sub

    Public Sub New(model As DataCube.DataModel.Model)
      MyBase.New(True)
      Dim table As Table
      table = model.Tables.Item(Ifc4.IfcStructuralLoadGroup.TableCode)
      SetTable(table, False)
    End Sub

    Public Property PredefinedType() As String
      Get
        Return GetStringValue(IfcStructuralLoadGroup.Properties.PredefinedType)
      End Get
      Set(value As String)
        SetStringValueIfChanged(IfcStructuralLoadGroup.Properties.PredefinedType, value)
      End Set
    End Property

    Public Property ActionType() As String
      Get
        Return GetStringValue(IfcStructuralLoadGroup.Properties.ActionType)
      End Get
      Set(value As String)
        SetStringValueIfChanged(IfcStructuralLoadGroup.Properties.ActionType, value)
      End Set
    End Property

    Public Property ActionSource() As String
      Get
        Return GetStringValue(IfcStructuralLoadGroup.Properties.ActionSource)
      End Get
      Set(value As String)
        SetStringValueIfChanged(IfcStructuralLoadGroup.Properties.ActionSource, value)
      End Set
    End Property

    ''' <summary>
    ''' Nullable, so a cleared coefficient reads back as Nothing instead of a default such as 0.
    ''' </summary>
    Public Property Coefficient() As Double?
      Get
        Return GetDoubleValue(IfcStructuralLoadGroup.Properties.Coefficient)
      End Get
      Set(value As Double?)
        SetDoubleValueIfChanged(IfcStructuralLoadGroup.Properties.Coefficient, value)
      End Set
    End Property

    Public Property Purpose() As String
      Get
        Return GetStringValue(IfcStructuralLoadGroup.Properties.Purpose)
      End Get
      Set(value As String)
        SetStringValueIfChanged(IfcStructuralLoadGroup.Properties.Purpose, value)
      End Set
    End Property

  End Class

  Partial Public Class IfcStructuralLoadLinearForce
    Inherits IfcStructuralLoadStatic

    Public Sub New(row As DataCube.DataModel.Row)
      MyBase.New(row)
    End Sub

    Public Sub New(model As DataCube.DataModel.Model)
      MyBase.New(True)
      Dim table As Table
      table = model.Tables.Item(Ifc4.IfcStructuralLoadLinearForce.TableCode)
      SetTable(table, False)
    End Sub

    ''' <summary>
    ''' Each of the six force and moment components is its own nullable column, so one axis can be
    ''' set while the others stay Nothing.
    ''' </summary>
    Public Property LinearForceX() As Double?
      Get
        Return GetDoubleValue(IfcStructuralLoadLinearForce.Properties.LinearForceX)
      End Get
      Set(value As Double?)
        SetDoubleValueIfChanged(IfcStructuralLoadLinearForce.Properties.LinearForceX, value)
      End Set
    End Property

    Public Property LinearForceY() As Double?
      Get
        Return GetDoubleValue(IfcStructuralLoadLinearForce.Properties.LinearForceY)
      End Get
      Set(value As Double?)
        SetDoubleValueIfChanged(IfcStructuralLoadLinearForce.Properties.LinearForceY, value)
      End Set
    End Property

    Public Property LinearForceZ() As Double?
      Get
        Return GetDoubleValue(IfcStructuralLoadLinearForce.Properties.LinearForceZ)
      End Get
      Set(value As Double?)
        SetDoubleValueIfChanged(IfcStructuralLoadLinearForce.Properties.LinearForceZ, value)
      End Set
    End Property

    Public Property LinearMomentX() As Double?
      Get
        Return GetDoubleValue(IfcStructuralLoadLinearForce.Properties.LinearMomentX)
      End Get
      Set(value As Double?)
        SetDoubleValueIfChanged(IfcStructuralLoadLinearForce.Properties.LinearMomentX, value)
      End Set
    End Property

    Public Property LinearMomentY() As Double?
      Get
        Return GetDoubleValue(IfcStructuralLoadLinearForce.Properties.LinearMomentY)
      End Get
      Set(value As Double?)
        SetDoubleValueIfChanged(IfcStructuralLoadLinearForce.Properties.LinearMomentY, value)
      End Set
    End Property

    Public Property LinearMomentZ() As Double?
      Get
        Return GetDoubleValue(IfcStructuralLoadLinearForce.Properties.LinearMomentZ)
      End Get
      Set(value As Double?)
        SetDoubleValueIfChanged(IfcStructuralLoadLinearForce.Properties.LinearMomentZ, value)
      End Set
    End Property

  End Class

  ''' <summary>
  ''' Abstract base for the element type of IfcStructuralLoadConfiguration.Values; the getter there
  ''' keeps only wrappers that derive from this class.
  ''' </summary>
  Public MustInherit Class IfcStructuralLoadOrResult
    Inherits IfcStructuralLoad

    Protected Sub New(row As DataCube.DataModel.Row)
      MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Forwards the dummy flag to IfcStructuralLoad so that derived classes can use the
    ''' model-constructor pattern.
    ''' </summary>
    Protected Sub New(dummy As Boolean)
      MyBase.New(dummy)
    End Sub

  End Class

End Namespace
