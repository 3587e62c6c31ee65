' Models one node in a tree of groups, where each node pairs a display name with the
' property-value part that defines its group. Children are attached through AddChildItem, which
' also sets the link back to the parent. The name path and the part list are both built by walking
' those parent links up to the root. CollectLeafItems walks down through the children instead.
Imports Belritro.Simplebim.Editor.Core.Template
Imports Belritro.Simplebim.Editor.Core.Template.TemplateItem

Namespace Global.GroupHierarchy
Friend Class GroupHierarchyItem
  Private _name As String
  Private _parentItem As GroupHierarchyItem
  Private _definitionValuePart As DefineGroupBasedOnPropertyValuesPart
  Private _childItems As List(Of GroupHierarchyItem)

  Friend ReadOnly Property Name As String
    Get
      Return _name
    End Get
  End Property

  ''' <summary>
  ''' Names run from the root down. For a chain Root &gt; Floor &gt; Room, reading this on Room
  ''' gives "Root, Floor, Room".
  ''' </summary>
  Friend ReadOnly Property HierarchicalNames As String
    Get
      Dim names As String = String.Empty
      Me.CollectHierarchicalNames(names)
      Return names
    End Get
  End Property

  ''' <summary>
  ''' The first call gets an empty string. Each step then puts its own name and a comma in front of
  ''' the names so far, and recurses into the parent until it reaches the root.
  ''' </summary>
  Private Sub CollectHierarchicalNames(ByRef names As String)
    If String.IsNullOrEmpty(names) Then
      names = Name
    Else
      names = (Me.Name + ", ") + names
    End If
    If _parentItem Is Nothing Then
      Return
    End If
    _parentItem.CollectHierarchicalNames(names)
  End Sub

  Friend ReadOnly Property ParentItem As GroupHierarchyItem
    Get
      Return _parentItem
    End Get
  End Property

  Friend ReadOnly Property DefinitionValuePart As DefineGroupBasedOnPropertyValuesPart
    Get
      Return _definitionValuePart
    End Get
  End Property

  ''' <summary>
  ''' A new list is built on every read, holding the parts from the root down to this item.
  ''' </summary>
  Friend ReadOnly Property DefinitionValuePartList As List(Of DefineGroupBasedOnPropertyValuesPart)
    Get
      Dim parts As New List(Of DefineGroupBasedOnPropertyValuesPart)
      CollectDefinitionValueParts(parts)
      Return parts
    End Get
  End Property

  Public Property ChildItems As List(Of GroupHierarchyItem)
    Get
      Return _childItems
    End Get
    Set(value As List(Of GroupHierarchyItem))
      _childItems = value
    End Set
  End Property

  ''' <summary>
  ''' Recursing into the parent before adding its own part puts ancestors first. Each part is added
  ''' through Clone rather than as the stored reference.
  ''' </summary>
  Private Sub CollectDefinitionValueParts(ByVal parts As List(Of DefineGroupBasedOnPropertyValuesPart))
    If Not System.Object.ReferenceEquals(Me._parentItem, Nothing) Then
      Me._parentItem.CollectDefinitionValueParts(parts)
    End If
    parts.Add(Me._definitionValuePart.Clone())
  End Sub

  ''' <summary>
  ''' Setting the parent link here is what lets HierarchicalNames and DefinitionValuePartList reach
  ''' the ancestors. No link to any earlier parent is removed.
  ''' </summary>
  Friend Sub AddChildItem(ByVal item As GroupHierarchyItem)
    item._parentItem = Me
    Me._childItems.Add(item)
  End Sub

  ''' <summary>
  ''' Works depth first in child order. An item with no children counts as a leaf and adds itself.
  ''' </summary>
  Friend Sub CollectLeafItems(leafItems As List(Of GroupHierarchyItem))
    If (Me._childItems.Count > 0) Then
      For Each childItem As GroupHierarchyItem In Me._childItems
        childItem.CollectLeafItems(leafItems)
      Next
    Else
      leafItems.Add(Me)
    End If
  End Sub
End Class
End Namespace
