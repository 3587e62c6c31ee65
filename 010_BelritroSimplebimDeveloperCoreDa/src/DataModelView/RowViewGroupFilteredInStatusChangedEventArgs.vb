' Event data for a change in a row view group's filtered-in status. The constructor reads the
' group's key, classification, in-scope rows and parent once and keeps the returned references.
' The Has… and value properties therefore report what the group returned at that moment instead of
' querying the group again. IsFilteredIn is the status value handed in by the raising code, not
' the group's current state.
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Namespace DataModelView
  Public Class RowViewGroupFilteredInStatusChangedEventArgs
    Inherits RowViewGroupEventArgsBase

    Friend Sub New(group As RowViewGroup, isFilteredIn As Boolean)
      MyBase.New(group)

      _groupKeyAtModify = group.Key
      _wasFilteredIn = isFilteredIn
      _classificationAtModify = group.Classification
      _rowViewsAtModify = group.InScopeRows
      ' A parent is resolved only when the model group has one: the model parent is mapped to its
      ' view through the model view's InScopeGroups. Otherwise the field stays Nothing and
      ' HasParent is False.
      If group.ModelGroup.HasParentGroup Then
        _parentAtModify = group.ModelView.InScopeGroups(group.ModelGroup.ParentGroup)
      End If
    End Sub

#Region "Readonly Key Properties"
    Public ReadOnly Property Key As GroupKey
      Get
        Return _groupKeyAtModify
      End Get
    End Property
    Private _groupKeyAtModify As GroupKey
#End Region


    Private _wasFilteredIn As Boolean
    Private _classificationAtModify As ClassificationBase
    Private _rowViewsAtModify As RowViewReadOnlyCollection
    Private _parentAtModify As RowViewGroup
    Public ReadOnly Property IsFilteredIn As Boolean
      Get
        Return _wasFilteredIn
      End Get

    End Property

    Public ReadOnly Property HasClassification As Boolean
      Get
        Return (Not _classificationAtModify Is Nothing)
      End Get

    End Property

    Public ReadOnly Property Classification As ClassificationBase
      Get
        Return _classificationAtModify
      End Get

    End Property
    Public ReadOnly Property HasRows As Boolean
      Get
        Return _rowViewsAtModify.Count > 0
      End Get

    End Property
    Public ReadOnly Property Rows As RowViewReadOnlyCollection
      Get
        Return _rowViewsAtModify
      End Get

    End Property


    Public ReadOnly Property HasParent As Boolean
      Get
        Return (Not _parentAtModify Is Nothing)
      End Get

    End Property

    Public ReadOnly Property Parent As RowViewGroup
      Get
        Return _parentAtModify
      End Get

    End Property
  End Class
End Namespace
