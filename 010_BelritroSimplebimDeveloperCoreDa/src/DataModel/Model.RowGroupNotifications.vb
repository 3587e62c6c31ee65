' Relays row group notifications from the model to its views and then to event listeners. Each
' handler ignores groups marked temporary, passes the args to every view, and only afterwards
' raises its event. While events are suspended, nothing is raised: the args go to the
' collected-events list if collection is on, and are otherwise dropped. Classification changes
' first go through the group collection before the views see them.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Math
Imports System.Diagnostics.CodeAnalysis

Namespace DataModel

  Partial Public NotInheritable Class Model
    Implements IDisposable
    Implements IWithAppearance3D
    Implements IWithAppearance2D
    Implements IComparable(Of Model)

    ''' <summary>
    ''' Every open view gets each change before listeners hear of it. Row group additions, removals
    ''' and the collect-rows toggle are the exceptions: they never reach the views.
    ''' </summary>
    ' The model's views (the collection both constructors create as _modelViews).
    Private ReadOnly Property Views As ModelViewCollection
        Get
            Return _modelViews
        End Get
    End Property
    Friend Event RowRemovedInternal As RowRemovedInternalEventHandler
    Friend Event CellValueChangedInternal As CellValueChangedInternalEventHandler


#Region " Cell value management "


#End Region


#Region " Child rows management "


#End Region

#Region " Child row groups management "



#End Region



#Region " RowGroup management "


#End Region

#Region " RowGroupClassification "

    Friend Sub OnRowGroupClassificationChanged(ByVal args As RowGroupClassificationChangedEventArgs)
      If args.Group.IsTemporary Then
        Return
      End If
      ' Runs before the view loop, so each view is called after the group collection has handled
      ' the reassignment.
      Me.Groups.InternalClassificationReassigned(args)
      For Each view As ModelView In Me.ModelViews
        view.modelview_rowgroupclassificationchanged(args)
      Next
      If args.Group.IsTemporary Then
        Return
      End If
      ' With events suspended and collection off, listeners never hear of this change, although
      ' the views already received it.
      If Me._eventsSuspended Then
        If Me._collectingEvents Then
          Me._collectedEvents.Add(args)
        End If
      Else
        RaiseEvent RowGroupClassificationChanged(Me, args)
      End If
    End Sub

#End Region

#Region " MemberRows change management"

    Friend Sub OnRowGroupRowsAdded(ByVal e As RowGroupRowsAddedEventArgs)
      If Not e.Group.IsTemporary Then
        ' An indexed loop over Views; with no views it goes straight to the suspension check.
        For i As Integer = 0 To Me.Views.Count - 1
          Me.Views(i).ModelView_RowGroupRowsChanged(e)
        Next
        If Me._eventsSuspended Then
          If Me._collectingEvents Then
            Me._collectedEvents.Add(e)
          End If
        Else
          RaiseEvent RowGroupRowsAdded(Me, e)
        End If
      End If
    End Sub


    ''' <summary>
    ''' Follows the same steps as OnRowGroupRowsAdded. Views get the same
    ''' ModelView_RowGroupRowsChanged call, while listeners get RowGroupRowsSet instead.
    ''' </summary>
    Friend Sub OnRowGroupRowsSet(ByVal e As RowGroupRowsSetEventArgs)
      If Not e.Group.IsTemporary Then
        For i As Integer = 0 To Me.Views.Count - 1
          Me.Views(i).ModelView_RowGroupRowsChanged(e)
        Next
        If Me._eventsSuspended Then
          If Me._collectingEvents Then
            Me._collectedEvents.Add(e)
          End If
        Else
          RaiseEvent RowGroupRowsSet(Me, e)
        End If
      End If
    End Sub




#End Region


  End Class


End Namespace
