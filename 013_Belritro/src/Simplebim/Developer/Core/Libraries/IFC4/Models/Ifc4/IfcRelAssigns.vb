' Wraps data-model rows as IFC4 assignment relationships. An abstract base holds the
' related-objects list and its type string, and each subclass adds a reference to the one element
' those objects are assigned to. Reads fetch stored rows with GetReferencedRow or
' GetReferencedRowList and turn them back into wrappers through Factory.GetWrapper. Writes pass
' each wrapper's Row to SetReferencedRow or SetReferencedRowList. Each concrete class can either
' wrap an existing Row, or take a Model and attach itself to that model's table for its own entity
' kind.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

  ''' <summary>
  ''' Abstract with only Protected constructors, so just the concrete assignment kinds below can be
  ''' created; both constructors forward unchanged to IfcRelationship.
  ''' </summary>
  Public MustInherit Class IfcRelAssigns

    Inherits IfcRelationship

#Region "Constructors"

    Protected Sub New(ByVal row As Row)
      MyBase.New(row)
    End Sub

    ''' <summary>
    ''' The Boolean overload lets subclass Model constructors reach the base without a Row; the flag
    ''' is passed through as given.
    ''' </summary>
    Protected Sub New(ByVal dummy As Boolean)
      MyBase.New(dummy)
    End Sub

#End Region ' Constructors

#Region "Fields"

#End Region ' Fields

#Region "Properties"

    ''' <summary>
    ''' The getter builds a fresh list on every read, so adding to or removing from the returned
    ''' list changes nothing stored; assign a whole list through the setter to keep a change.
    ''' </summary>
    Public Property RelatedObjects As List(Of IfcObjectDefinition)
      Get
        Dim objDefinitions As New List(Of IfcObjectDefinition)
        Dim rows As List(Of Row) = GetReferencedRowList(Ifc4Ids.RelatedObjects)
        ' A missing or empty reference list gives an empty list, never Nothing.
        If rows IsNot Nothing AndAlso rows.Count > 0 Then
          Dim w As Ifc4Base
          For Each rowItem As Row In rows
            w = Ifc4.Factory.GetWrapper(rowItem)
            ' Rows whose wrapper is Nothing or is not an IfcObjectDefinition are skipped, so the
            ' result can be shorter than what is stored: three stored rows where one wraps as
            ' another kind give two items.
            If w IsNot Nothing AndAlso TypeOf w Is IfcObjectDefinition Then
              objDefinitions.Add(w)
            End If
          Next
        End If
        Return objDefinitions
      End Get
      Set(value As List(Of IfcObjectDefinition))
        ' Replaces the stored references with the given wrappers' Rows in the same order; value
        ' must not be Nothing, and an empty list stores an empty reference list.
        Dim rows As New List(Of Row)
        For Each objDefinition In value
          rows.Add(objDefinition.Row)
        Next
        SetReferencedRowList(Ifc4Ids.RelatedObjects, rows)
      End Set
    End Property

    Public Property RelatedObjectsType As String
      Get
        Return GetStringValue(Ifc4Ids.RelatedObjectsType)
      End Get
      Set(value As String)
        SetStringValueIfChanged(Ifc4Ids.RelatedObjectsType, value)
      End Set
    End Property

#End Region ' Properties

#Region "Methods"

#End Region ' Methods

  End Class 'IfcRelAssigns

  ''' <summary>
  ''' Assigns the related objects to an actor, optionally with the role the actor plays.
  ''' </summary>
  Public Class IfcRelAssignsToActor

    Inherits IfcRelAssigns

#Region "Constructors"

    Public Sub New(ByVal row As Row)
      MyBase.New(row)
    End Sub

    ''' <summary>
    ''' MyBase.New has to be the first statement of a Visual Basic constructor, so the Boolean base
    ''' overload runs before the IfcRelAssignsToActor table is looked up in the model and attached
    ''' with SetTable.
    ''' </summary>
    Public Sub New(ByVal model As Model)
      MyBase.New(True)
      Dim modelTable As Table = model.Tables(Ifc4Ids.IfcRelAssignsToActor)
      SetTable(modelTable, False)
    End Sub

#End Region ' Constructors

#Region "Fields"

#End Region ' Fields

#Region "Properties"

    Public Property RelatingActor As IfcActor
      Get
        ' The TypeOf check guards the implicit narrowing on return: a missing reference, or one
        ' that wraps as another kind, reads as Nothing instead of failing the conversion.
        Dim w = Factory.GetWrapper(GetReferencedRow(Ifc4Ids.RelatingActor))
        If w IsNot Nothing AndAlso TypeOf w Is IfcActor Then
          Return w
        End If
        Return Nothing
      End Get
      Set(value As IfcActor)
        ' value.Row is read directly, so Nothing cannot be passed to clear the reference.
        Call SetReferencedRow(Ifc4Ids.RelatingActor, value.Row)
      End Set
    End Property

    Public Property ActingRole As IfcActorRole
      Get
        ' Same filtering as RelatingActor: a reference that is absent or is not an IfcActorRole
        ' reads as Nothing.
        Dim w = Factory.GetWrapper(GetReferencedRow(Ifc4Ids.ActingRole))
        If w IsNot Nothing AndAlso TypeOf w Is IfcActorRole Then
          Return w
        End If
        Return Nothing
      End Get
      Set(value As IfcActorRole)
        Call SetReferencedRow(Ifc4Ids.ActingRole, value.Row)
      End Set
    End Property

#End Region ' Properties

#Region "Methods"

#End Region ' Methods

  End Class ' IfcRelAssignsToActor

  Public Class IfcRelAssignsToControl

    Inherits IfcRelAssigns

#Region "Constructors"

    Public Sub New(ByVal row As Row)
      MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Like the other Model constructors, this attaches the wrapper to the model's own
    ''' IfcRelAssignsToControl table rather than to an existing row.
    ''' </summary>
    Public Sub New(ByVal model As Model)
      MyBase.New(True)
      Dim modelTable As Table = model.Tables(Ifc4Ids.IfcRelAssignsToControl)
      SetTable(modelTable, False)
    End Sub

#End Region ' Constructors

#Region "Fields"

#End Region ' Fields

#Region "Properties"

    Public Property RelatingControl As IfcControl
      Get

        ' Reads as Nothing unless the referenced row wraps as an IfcControl.
        Dim w = Factory.GetWrapper(GetReferencedRow(Ifc4Ids.RelatingControl))
        If w IsNot Nothing AndAlso TypeOf w Is IfcControl Then
          Return w
        End If
        Return Nothing
      End Get
      Set(value As IfcControl)
        Call SetReferencedRow(Ifc4Ids.RelatingControl, value.Row)
      End Set
    End Property

#End Region ' Properties

#Region "Methods"

#End Region ' Methods

  End Class ' IfcRelAssignsToControl

  Public Class IfcRelAssignsToGroup

    Inherits IfcRelAssigns

#Region "Constructors"

    Public Sub New(ByVal row As Row)
      MyBase.New(row)
    End Sub

    ''' <summary>
    ''' This Protected Boolean overload lets IfcRelAssignsToGroupByFactor bypass this class's Model
    ''' constructor, which would attach the group table, and attach its own table instead.
    ''' </summary>
    Protected Sub New(ByVal dummy As Boolean)
      MyBase.New(dummy)
    End Sub

    Public Sub New(ByVal model As Model)
      MyBase.New(True)
      Dim modelTable As Table = model.Tables(Ifc4Ids.IfcRelAssignsToGroup)
      SetTable(modelTable, False)
    End Sub

#End Region ' Constructors

#Region "Fields"

#End Region ' Fields

#Region "Properties"

    Public Property RelatingGroup As IfcGroup
      Get
        ' A missing reference, or one that is not an IfcGroup, reads as Nothing.
        Dim w = Factory.GetWrapper(GetReferencedRow(Ifc4Ids.RelatingGroup))
        If w IsNot Nothing AndAlso TypeOf w Is IfcGroup Then
          Return w
        End If
        Return Nothing
      End Get
      Set(value As IfcGroup)
        Call SetReferencedRow(Ifc4Ids.RelatingGroup, value.Row)
      End Set
    End Property

#End Region ' Properties

#Region "Methods"

#End Region ' Methods

  End Class ' IfcRelAssignsToGroup

  ''' <summary>
  ''' A group assignment that also carries a numeric factor on the relationship row.
  ''' </summary>
  Public Class IfcRelAssignsToGroupByFactor

    Inherits IfcRelAssignsToGroup

#Region "Constructors"

    Public Sub New(ByVal row As Row)
      MyBase.New(row)
    End Sub

    Public Sub New(ByVal model As Model)
      ' Chains to the Protected Boolean constructor of IfcRelAssignsToGroup, so only the
      ' IfcRelAssignsToGroupByFactor table is attached.
      MyBase.New(True)
      Dim modelTable As Table = model.Tables(Ifc4Ids.IfcRelAssignsToGroupByFactor)
      SetTable(modelTable, False)
    End Sub

#End Region ' Constructors

#Region "Fields"

#End Region ' Fields

#Region "Properties"

    ''' <summary>
    ''' A nullable Double, so Nothing is a valid value in both directions and is handed straight to
    ''' SetDoubleValueIfChanged.
    ''' </summary>
    Public Property Factor As Double?
      Get
        Return GetDoubleValue(Ifc4Ids.Factor)
      End Get
      Set(value As Double?)
        SetDoubleValueIfChanged(Ifc4Ids.Factor, value)
      End Set
    End Property

#End Region ' Properties

#Region "Methods"

#End Region ' Methods

  End Class ' IfcRelAssignsToGroupByFactor

  Public Class IfcRelAssignsToProcess

    Inherits IfcRelAssigns

#Region "Constructors"

    Public Sub New(ByVal row As Row)
      MyBase.New(row)
    End Sub

    Public Sub New(ByVal model As Model)
      MyBase.New(True)
      Dim modelTable As Table = model.Tables(Ifc4Ids.IfcRelAssignsToProcess)
      SetTable(modelTable, False)
    End Sub

#End Region ' Constructors

#Region "Fields"

#End Region ' Fields

#Region "Properties"

    Public Property RelatingProcess As Ifc4Base
      Get
        ' Typed as Ifc4Base with no TypeOf filter, so whatever wrapper the factory builds for the
        ' referenced row is returned, Nothing included.
        Return Factory.GetWrapper(GetReferencedRow(Ifc4Ids.RelatingProcess))
      End Get
      Set(value As Ifc4Base)
        Call SetReferencedRow(Ifc4Ids.RelatingProcess, value.Row)
      End Set
    End Property

    Public Property QuantityInProcess As IfcMeasureWithUnit
      Get
        Dim w = Factory.GetWrapper(GetReferencedRow(Ifc4Ids.QuantityInProcess))
        ' A missing reference, or one that is not an IfcMeasureWithUnit, reads as Nothing.
        If w IsNot Nothing AndAlso TypeOf w Is IfcMeasureWithUnit Then
          Return w
        End If
        Return Nothing
      End Get
      Set(value As IfcMeasureWithUnit)
        Call SetReferencedRow(Ifc4Ids.QuantityInProcess, value.Row)
      End Set
    End Property

#End Region ' Properties

#Region "Methods"

#End Region ' Methods

  End Class ' IfcRelAssignsToProcess

  Public Class IfcRelAssignsToProduct

    Inherits IfcRelAssigns

#Region "Constructors"

    Public Sub New(ByVal row As Row)
      MyBase.New(row)
    End Sub

    Public Sub New(ByVal model As Model)
      MyBase.New(True)
      Dim modelTable As Table = model.Tables(Ifc4Ids.IfcRelAssignsToProduct)
      SetTable(modelTable, False)
    End Sub

#End Region ' Constructors

#Region "Fields"

#End Region ' Fields

#Region "Properties"

    Public Property RelatingProduct As Ifc4Base
      Get
        ' Unfiltered like RelatingProcess: any wrapper kind, or Nothing, comes back as is.
        Return Factory.GetWrapper(GetReferencedRow(Ifc4Ids.RelatingProduct))
      End Get
      Set(value As Ifc4Base)
        Call SetReferencedRow(Ifc4Ids.RelatingProduct, value.Row)
      End Set
    End Property

#End Region ' Properties

#Region "Methods"

#End Region ' Methods

  End Class ' IfcRelAssignsToProduct

  Public Class IfcRelAssignsToResource

    Inherits IfcRelAssigns

#Region "Constructors"

    Public Sub New(ByVal row As Row)
      MyBase.New(row)
    End Sub

    Public Sub New(ByVal model As Model)
      MyBase.New(True)
      Dim modelTable As Table = model.Tables(Ifc4Ids.IfcRelAssignsToResource)
      SetTable(modelTable, False)
    End Sub

#End Region ' Constructors

#Region "Fields"

#End Region ' Fields

#Region "Properties"

    Public Property RelatingResource As Ifc4Base
      Get
        ' No type check here either; the caller gets the factory's result for the referenced row
        ' unchanged.
        Return Factory.GetWrapper(GetReferencedRow(Ifc4Ids.RelatingResource))
      End Get
      Set(value As Ifc4Base)
        Call SetReferencedRow(Ifc4Ids.RelatingResource, value.Row)
      End Set
    End Property

#End Region ' Properties

#Region "Methods"

#End Region ' Methods

  End Class ' IfcRelAssignsToResource

End Namespace 'Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
