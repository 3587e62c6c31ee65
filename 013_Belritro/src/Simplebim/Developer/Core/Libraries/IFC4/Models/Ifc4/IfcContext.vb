' Typed wrapper over a context row with three text attributes read and written by name, a list of
' representation contexts and a single unit assignment. On read, referenced rows become wrappers
' through Factory.GetWrapper and are filtered by type. On write, only the Row of each wrapper is
' passed on.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Public MustInherit Class IfcContext
  Inherits IfcObjectDefinition

#Region "Constructors"
  Protected Sub New(row As Row)
    MyBase.New(row)
  End Sub

  Protected Sub New(dummy As Boolean)
    MyBase.New(dummy)
  End Sub
#End Region

#Region "Properties"
  Public Property ObjectType As String
    Get
      Return GetStringValue("ObjectType")
    End Get
    Set(value As String)
      SetStringValueIfChanged("ObjectType", value)
    End Set
  End Property

  Public Property LongName As String
    Get
      Return GetStringValue("LongName")
    End Get
    Set(value As String)
      SetStringValueIfChanged("LongName", value)
    End Set
  End Property

  Public Property Phase As String
    Get
      Return GetStringValue("Phase")
    End Get
    Set(value As String)
      SetStringValueIfChanged("Phase", value)
    End Set
  End Property

  ''' <summary>
  ''' Each read returns a new list, so edits to it are lost unless the list is assigned back.
  ''' Entries whose wrapper is not an IfcRepresentationContext are dropped, so the count can be
  ''' lower than the number of stored references.
  ''' </summary>
  Public Property RepresentationContexts As List(Of IfcRepresentationContext)
    Get
      Dim returnItems As New List(Of IfcRepresentationContext)
      Dim rows = GetReferencedRowList("RepresentationContexts")
      If (Not rows Is Nothing AndAlso rows.Count > 0) Then
        For Each referencedRow As Row In rows
          Dim wrapper = Factory.GetWrapper(referencedRow)
          If (Not wrapper Is Nothing AndAlso TypeOf wrapper Is IfcRepresentationContext) Then

            returnItems.Add(DirectCast(wrapper, IfcRepresentationContext))
          End If
        Next
      End If
      Return returnItems
    End Get
    Set(value As List(Of IfcRepresentationContext))
      ' The list and every item in it must be non-Nothing, because item.Row is read from each
      ' item. An empty list passes an empty row list on.
      Dim valueRows = New List(Of Row)
      For Each item In value
        valueRows.Add(item.Row)
      Next
      SetReferencedRowList("RepresentationContexts", valueRows)
    End Set
  End Property

  ''' <summary>
  ''' Returns Nothing whenever the wrapper is absent or is not an IfcUnitAssignment, so callers
  ''' cannot tell those two cases apart.
  ''' </summary>
  Public Property UnitsInContext As IfcUnitAssignment
    Get
      Dim wrapper = Factory.GetWrapper(GetReferencedRow("UnitsInContext"))
      If (Not wrapper Is Nothing AndAlso TypeOf wrapper Is IfcUnitAssignment) Then
        Return DirectCast(wrapper, IfcUnitAssignment)
      Else
        Return Nothing
      End If
    End Get
    Set(value As IfcUnitAssignment)
      SetReferencedRow("UnitsInContext", value.Row)
    End Set
  End Property
#End Region
End Class

End Namespace
