Imports Belritro.simplebim.Developer.Core.Decimator
Imports Belritro.simplebim.Developer.Core.DataCube.Collections
Imports Belritro.simplebim.Developer.Core.DataCube.Data
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.DataCube.Exceptions
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Interfaces
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.simplebim.Developer.Core.Math

Namespace DataModel

  Partial Public NotInheritable Class Model
#Region "Fields"
#End Region

#Region "Events"

#End Region


#Region "Event-Invokations"

    ''' <summary>
    ''' Event-invokation for the "OnRowGroupRowRemoved"-Event.
    ''' </summary>
    ''' <param name="newArgs"></param>
    Friend Sub OnRowGroupRowsRemoved(ByVal newArgs As RowGroupRowsRemovedEventArgs)
      ' Changes to temporary row groups are neither raised nor collected. The category events
      ' below have no such check.
      If newArgs.Group.IsTemporary Then
        Return
      End If

      ' Three outcomes: raise now, queue for later, or drop when suppressed without collecting.
      If Not _eventsSuspended Then
        'Wenn nicht vorher Events unterdrückt werden

        'Raise Event
        RaiseEvent RowGroupRowsRemoved(Me, newArgs)
      ElseIf _collectingEvents Then
        _collectedEvents.Add(newArgs)
      End If
    End Sub

    ''' <summary>
    ''' Event-invokation for the "OnRowGroupRowsCleared"-Event.
    ''' </summary>
    ''' <param name="newArgs"></param>
    Friend Sub OnRowGroupRowsCleared(ByVal newArgs As RowGroupRowsClearedEventArgs)
      If newArgs.Group.IsTemporary Then
        Return
      End If

      If Not _eventsSuspended Then
        'Wenn nicht vorher Events unterdrückt werden

        'Raise Event
        RaiseEvent RowGroupRowsCleared(Me, newArgs)
      ElseIf _collectingEvents Then
        _collectedEvents.Add(newArgs)
      End If
    End Sub

    ''' <summary>
    ''' Event-invokation for the "OnRowGroupCollectRowsFromChildGroupsChanged"-Event.
    ''' </summary>
    ''' <param name="newArgs"></param>
    Friend Sub OnRowGroupCollectRowsFromChildGroupsChanged(ByVal newArgs As RowGroupCollectRowsFromChildGroupsChangedEventArgs)
      If newArgs.Group.IsTemporary Then
        Return
      End If

      If Not _eventsSuspended Then
        'Wenn nicht vorher Events unterdrückt werden

        'Raise Event
        RaiseEvent RowGroupCollectRowsFromChildGroupsChanged(Me, newArgs)
      ElseIf _collectingEvents Then
        _collectedEvents.Add(newArgs)
      End If

    End Sub

    ''' <summary>
    ''' Event-invokation for the "OnRowGroupCategoryAdded"-Event.
    ''' </summary>
    ''' <param name="newArgs"></param>
    Friend Sub OnRowGroupCategoryAdded(ByVal newArgs As RowGroupCategoryAddedEventArgs)
      If Not _eventsSuspended Then
        'Wenn nicht vorher Events unterdrückt werden

        'Raise Event
        RaiseEvent RowGroupCategoryAdded(Me, newArgs)
      ElseIf _collectingEvents Then
        _collectedEvents.Add(newArgs)
      End If
    End Sub

    ''' <summary>
    ''' Event-invokation for the "RowGroupCategoryRemoved"-Event.
    ''' </summary>
    ''' <param name="newArgs"></param>
    Friend Sub OnRowGroupCategoryRemoved(ByVal newArgs As RowGroupCategoryRemovedEventArgs)
      If Not _eventsSuspended Then
        'Wenn nicht vorher Events unterdrückt werden

        'Raise Event
        RaiseEvent RowGroupCategoryRemoved(Me, newArgs)
      ElseIf _collectingEvents Then
        _collectedEvents.Add(newArgs)
      End If
    End Sub

#End Region

#Region "ISerializable-Members"
#End Region

  End Class


End Namespace
