' Event data for a removed row view group. The constructor reads the group's key, classification,
' in-scope rows and parent once and stores them, so handlers read these from the event rather than
' from the group. The Had… properties test those stored values for Nothing or emptiness.
' WasFilteredIn is the filter status passed by the raising code.
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Namespace DataModelView
  Public Class RowViewGroupRemovedEventArgs
    Inherits RowViewGroupEventArgsBase

    Friend Sub New(group As RowViewGroup, wasFilteredIn As Boolean)
      MyBase.New(group)

      _groupKeyAtModify = group.Key
      _classificationAtModify = group.Classification
      _rowViewsAtModify = group.InScopeRows
      ' The parent view is looked up through InScopeGroups only when the model group has a parent;
      ' otherwise HadParent is False.
      If group.ModelGroup.HasParentGroup Then
        _parentAtModify = group.ModelView.InScopeGroups(group.ModelGroup.ParentGroup)
      End If
      _wasFilteredIn = wasFilteredIn
    End Sub

#Region "Readonly Key Properties"

    Public ReadOnly Property Key As GroupKey
      Get
        Return _groupKeyAtModify
      End Get
    End Property

    Private _groupKeyAtModify As GroupKey

#End Region
    Private _classificationAtModify As ClassificationBase
    Private _rowViewsAtModify As RowViewReadOnlyCollection
    Private _parentAtModify As RowViewGroup
    Private _wasFilteredIn As Boolean


    Public ReadOnly Property HadClassification As Boolean
      Get
        Return (Not _classificationAtModify Is Nothing)
      End Get

    End Property

    Public ReadOnly Property Classification As ClassificationBase
      Get
        Return _classificationAtModify
      End Get

    End Property
    Public ReadOnly Property HadRows As Boolean
      Get
        ' Relies on InScopeRows having returned a collection; an empty one makes HadRows False.
        Return _rowViewsAtModify.Count > 0
      End Get

    End Property
    Public ReadOnly Property Rows As RowViewReadOnlyCollection
      Get
        Return _rowViewsAtModify
      End Get

    End Property


    Public ReadOnly Property HadParent As Boolean
      Get
        Return (Not _parentAtModify Is Nothing)
      End Get

    End Property

    Public ReadOnly Property Parent As RowViewGroup
      Get
        Return _parentAtModify
      End Get

    End Property


    Public ReadOnly Property WasFilteredIn As Boolean
      Get
        Return _wasFilteredIn
      End Get
    End Property


  End Class
End Namespace
