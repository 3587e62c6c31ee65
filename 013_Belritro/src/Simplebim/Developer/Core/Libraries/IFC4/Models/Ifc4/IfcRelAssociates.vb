' Wraps data-model rows as IFC4 association relationships, which link a list of objects to one
' approval, classification, constraint, document or library element. The abstract base stores the
' related objects as a reference list. Each subclass adds one reference to the element being
' associated, and the constraint kind also holds an intent string. Reads rebuild wrappers from
' stored rows through Factory.GetWrapper, and writes store each wrapper's Row.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

  ''' <summary>
  ''' Abstract with Protected constructors; the concrete subclasses pick the table through their own
  ''' Model constructors.
  ''' </summary>
  Public MustInherit Class IfcRelAssociates

    Inherits IfcRelationship

#Region "Constructors"

    Protected Sub New(ByVal row As Row)
      MyBase.New(row)
    End Sub

    Protected Sub New(ByVal dummy As Boolean)
      MyBase.New(dummy)
    End Sub

#End Region ' Constructors

#Region "Fields"

#End Region ' Fields

#Region "Properties"

    ''' <summary>
    ''' Typed as Ifc4Base, so any wrapper kind may be related; the getter builds a new list on each
    ''' read, and an absent or empty reference list yields an empty list.
    ''' </summary>
    Public Property RelatedObjects As List(Of Ifc4Base)
      Get
        Dim objDefinitions As New List(Of Ifc4Base)
        Dim rows As List(Of Row) = GetReferencedRowList(Ifc4Ids.RelatedObjects)
        If rows IsNot Nothing AndAlso rows.Count > 0 Then
          Dim w As Ifc4Base
          For Each rowItem As Row In rows
            w = Ifc4.Factory.GetWrapper(rowItem)
            ' Because w is already an Ifc4Base, only rows for which the factory returns Nothing
            ' are dropped: two stored rows with one unwrappable give a one-item list.
            If w IsNot Nothing AndAlso TypeOf w Is Ifc4Base Then
              objDefinitions.Add(w)
            End If
          Next
        End If
        Return objDefinitions
      End Get
      Set(value As List(Of Ifc4Base))
        ' Replaces the whole stored list with the given wrappers' Rows in order; value must not be
        ' Nothing.
        Dim rows As New List(Of Row)
        For Each objDefinition In value
          rows.Add(objDefinition.Row)
        Next
        SetReferencedRowList(Ifc4Ids.RelatedObjects, rows)
      End Set
    End Property

#End Region ' Properties

#Region "Methods"

#End Region ' Methods

  End Class ' IfcRelAssociates

  Public Class IfcRelAssociatesApproval

    Inherits IfcRelAssociates

#Region "Constructors"

    Public Sub New(ByVal row As Row)
      MyBase.New(row)
    End Sub

    Public Sub New(ByVal model As Model)
      ' The Boolean base overload runs first, then the model's IfcRelAssociatesApproval table is
      ' attached with SetTable.
      MyBase.New(True)
      Dim modelTable As Table = model.Tables(Ifc4Ids.IfcRelAssociatesApproval)
      SetTable(modelTable, False)
    End Sub

#End Region ' Constructors

#Region "Fields"

#End Region ' Fields

#Region "Properties"

    Public Property RelatingApproval As IfcApproval
      Get
        ' Reads as Nothing when the reference is missing or wraps as something other than an
        ' IfcApproval.
        Dim w = Factory.GetWrapper(GetReferencedRow(Ifc4Ids.RelatingApproval))
        If w IsNot Nothing AndAlso TypeOf w Is IfcApproval Then
          Return w
        End If
        Return Nothing
      End Get
      Set(value As IfcApproval)
        ' Dereferences value.Row, so Nothing cannot be passed to clear the reference.
        Call SetReferencedRow(Ifc4Ids.RelatingApproval, value.Row)
      End Set
    End Property

#End Region ' Properties

#Region "Methods"

#End Region ' Methods

  End Class ' IfcRelAssociatesApproval

  Public Class IfcRelAssociatesClassification

    Inherits IfcRelAssociates

#Region "Constructors"

    Public Sub New(ByVal row As Row)
      MyBase.New(row)
    End Sub

    Public Sub New(ByVal model As Model)
      MyBase.New(True)
      Dim modelTable As Table = model.Tables(Ifc4Ids.IfcRelAssociatesClassification)
      SetTable(modelTable, False)
    End Sub

#End Region ' Constructors

#Region "Fields"

#End Region ' Fields

#Region "Properties"

    Public Property RelatingClassification As Ifc4Base
      Get
        ' No type filter: returns whatever wrapper, or Nothing, the factory gives for the
        ' referenced row.
        Return Factory.GetWrapper(GetReferencedRow(Ifc4Ids.RelatingClassification))
      End Get
      Set(value As Ifc4Base)
        Call SetReferencedRow(Ifc4Ids.RelatingClassification, value.Row)
      End Set
    End Property

#End Region ' Properties

#Region "Methods"

#End Region ' Methods

  End Class ' IfcRelAssociatesClassification

  Public Class IfcRelAssociatesConstraint

    Inherits IfcRelAssociates

#Region "Constructors"

    Public Sub New(ByVal row As Row)
      MyBase.New(row)
    End Sub

    Public Sub New(ByVal model As Model)
      MyBase.New(True)
      Dim modelTable As Table = model.Tables(Ifc4Ids.IfcRelAssociatesConstraint)
      SetTable(modelTable, False)
    End Sub

#End Region ' Constructors

#Region "Fields"

#End Region ' Fields

#Region "Properties"

    ''' <summary>
    ''' A plain string held on the relationship row itself rather than a reference to another row.
    ''' </summary>
    Public Property Intent As String
      Get
        Return GetStringValue(Ifc4Ids.Intent)
      End Get
      Set(value As String)
        SetStringValueIfChanged(Ifc4Ids.Intent, value)
      End Set
    End Property

    Public Property RelatingConstraint As IfcConstraint
      Get
        ' A reference that is absent or is not an IfcConstraint reads as Nothing.
        Dim w = Factory.GetWrapper(GetReferencedRow(Ifc4Ids.RelatingConstraint))
        If w IsNot Nothing AndAlso TypeOf w Is IfcConstraint Then
          Return w
        End If
        Return Nothing
      End Get
      Set(value As IfcConstraint)
        Call SetReferencedRow(Ifc4Ids.RelatingConstraint, value.Row)
      End Set
    End Property

#End Region ' Properties

#Region "Methods"

#End Region ' Methods

  End Class ' IfcRelAssociatesConstraint

  Public Class IfcRelAssociatesDocument

    Inherits IfcRelAssociates

#Region "Constructors"

    Public Sub New(ByVal row As Row)
      MyBase.New(row)
    End Sub

    Public Sub New(ByVal model As Model)
      MyBase.New(True)
      Dim modelTable As Table = model.Tables(Ifc4Ids.IfcRelAssociatesDocument)
      SetTable(modelTable, False)
    End Sub

#End Region ' Constructors

#Region "Fields"

#End Region ' Fields

#Region "Properties"

    Public Property RelatingDocument As Ifc4Base
      Get
        ' Unfiltered like RelatingClassification, so any wrapper kind may come back.
        Return Factory.GetWrapper(GetReferencedRow(Ifc4Ids.RelatingDocument))
      End Get
      Set(value As Ifc4Base)
        Call SetReferencedRow(Ifc4Ids.RelatingDocument, value.Row)
      End Set
    End Property

#End Region ' Properties

#Region "Methods"

#End Region ' Methods

  End Class ' IfcRelAssociatesDocument

  Public Class IfcRelAssociatesLibrary

    Inherits IfcRelAssociates

#Region "Constructors"

    Public Sub New(ByVal row As Row)
      MyBase.New(row)
    End Sub

    Public Sub New(ByVal model As Model)
      MyBase.New(True)
      Dim modelTable As Table = model.Tables(Ifc4Ids.IfcRelAssociatesLibrary)
      SetTable(modelTable, False)
    End Sub

#End Region ' Constructors

#Region "Fields"

#End Region ' Fields

#Region "Properties"

    Public Property RelatingLibrary As Ifc4Base
      Get
        ' Also unfiltered; the setter needs a non-Nothing value because it reads value.Row.
        Return Factory.GetWrapper(GetReferencedRow(Ifc4Ids.RelatingLibrary))
      End Get
      Set(value As Ifc4Base)
        Call SetReferencedRow(Ifc4Ids.RelatingLibrary, value.Row)
      End Set
    End Property

#End Region ' Properties

#Region "Methods"

#End Region ' Methods

  End Class ' IfcRelAssociatesLibrary

End Namespace 'Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
