' Sends model change notifications for column conversion, row addition and removal, cell value
' changes and row group changes to up to three kinds of receivers. Most raisers first pass the
' change to every ModelView in ModelViews, then raise an internal event, and only then handle the
' public event. The public event depends on the shared flags _eventsSuspended and
' _collectingEvents. When not suspended, it is raised at once. When suspended with collecting on,
' its arguments are appended to _collectedEvents. When suspended with collecting off, it is
' dropped, while the view calls and internal events still run.
Imports Belritro.simplebim.Developer.Core.DataCube.CodeSource.UnitOfMeasureSource
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.simplebim.Developer.Core.Math

Namespace DataModel

    Partial Public NotInheritable Class Model
        Implements IDisposable
        Implements IWithAppearance3D
        Implements IComparable(Of Model)

#Region "Events"

#Region "ColumnEvents"

#Region "ColumnChanged"

        ''' <summary>
        ''' Friend-only counterpart of ColumnConverted. OnColumnConverted raises it before checking
        ''' suspension, so in-assembly subscribers hear of every conversion even while public events
        ''' are held back.
        ''' </summary>
        Friend Event ColumnConvertedInternal As ColumnConvertedInternalEventHandler

#End Region 'ColumnChanged

#End Region 'ColumnEvents

#Region "RowEvents"

#Region "RowAdded"

        ''' <summary>
        ''' Friend-only counterpart of RowAdded, which OnRowAdded raises whether or not events are
        ''' suspended.
        ''' </summary>
        Friend Event RowAddedInternal As RowAddedInternalEventHandler

#End Region 'RowAdded

#Region "RowRemoved"

#End Region 'RowRemoved

#Region "CellValueChanged"

#End Region 'CellValueChanged

#End Region 'RowEvents

#Region "RowGroupEvents"

#Region "RowGroupAdded"

#End Region 'RowGroupAdded

#Region "RowGroupReplaced"

#End Region 'RowGroupReplaced

#Region "RowGroupRemoved"

#End Region 'RowGroupRemoved

#Region "RowGroupNameChanged"

#End Region 'RowGroupNameChanged

#Region "RowGroupClassificationChanged"

#End Region 'RowGroupClassificationChanged

#Region "RowsAddedToAGroup"

#End Region 'RowsAddedToAGroup

#Region "RowsSetToAGroup"

#End Region 'RowsSetToAGroup

#End Region 'RowGroupEvents

#End Region 'Events

#Region "Fields"

#Region "General"


#End Region 'General

#End Region 'Fields

        ''' <summary>Raised after a column has been converted.</summary>
        ''' <param name="column">The column.</param>
        ''' <param name="sourceColumnType">The source column type.</param>
        ''' <param name="targetColumnType">The target column type.</param>
        Friend Sub OnColumnConverted(ByVal column As ColumnBase, ByVal sourceColumnType As Columns.ColumnType, ByVal targetColumnType As Columns.ColumnType)
            ' The arguments are built before the view loop because the views receive this same
            ' object, which is then reused for both events and for the collected list.
            Dim eventArgs As New ColumnConvertedEventArgs(column, sourceColumnType, targetColumnType)

            For Each view As ModelView In Me.ModelViews
                view.OnColumnConverted(eventArgs)
            Next

            ' Raised after the views are updated, so internal handlers see views that already
            ' reflect the conversion.
            RaiseEvent ColumnConvertedInternal(Me, eventArgs)

            ' Suspended with collecting off means the public notification is simply lost, even
            ' though the views and the internal event above have already run.
            If Me._eventsSuspended Then
                If Me._collectingEvents Then
                    Me._collectedEvents.Add(eventArgs)
                End If
            Else
                RaiseEvent ColumnConverted(Me, eventArgs)
            End If
        End Sub


        ''' <summary>Called when a row was added.</summary>
        ''' <param name="simpleBimDataModelRow">The added row.</param>
        Friend Sub OnRowAdded(ByVal simpleBimDataModelRow As Row)
            ' Views receive the row itself rather than event arguments, so the arguments are only
            ' created afterwards.
            For Each view As ModelView In Me.ModelViews
                view.OnRowAdded(simpleBimDataModelRow)
            Next

            Dim eventArgs As New RowAddedEventArgs(simpleBimDataModelRow)

            RaiseEvent RowAddedInternal(Me, eventArgs)

            If Me._eventsSuspended Then
                If Me._collectingEvents Then
                    Me._collectedEvents.Add(eventArgs)
                End If
            Else
                RaiseEvent RowAdded(Me, eventArgs)
            End If
        End Sub

        ''' <summary>Called when a row was removed.</summary>
        ''' <param name="simpleBimDataModelReferenceValue">The removed reference value.</param>
        Friend Sub OnRowRemoved(ByVal simpleBimDataModelReferenceValue As Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues.ReferenceValue)
            For Each view As ModelView In Me.ModelViews
                view.OnRowRemoved(simpleBimDataModelReferenceValue)
            Next

            Dim eventArgs As New RowRemovedEventArgs(simpleBimDataModelReferenceValue)

            RaiseEvent RowRemovedInternal(Me, eventArgs)

            If Me._eventsSuspended Then
                If Me._collectingEvents Then
                    Me._collectedEvents.Add(eventArgs)
                End If
            Else
                RaiseEvent RowRemoved(Me, eventArgs)
            End If
        End Sub

        ''' <summary>Called when a cell value changed.</summary>
        ''' <param name="cellValueChangeEventArgs">The arguments of the event.</param>
        Friend Sub OnCellValueChanged(ByVal cellValueChangeEventArgs As CellValueChangeEventArgs)
            ' The caller's arguments object is passed on unchanged to the views, the internal
            ' event and possibly the collected list, so all of them share one instance.
            For Each view As ModelView In Me.ModelViews
                view.OnCellValueChanged(cellValueChangeEventArgs)
            Next

            RaiseEvent CellValueChangedInternal(Me, cellValueChangeEventArgs)

            If Me._eventsSuspended Then
                If Me._collectingEvents Then
                    Me._collectedEvents.Add(cellValueChangeEventArgs)
                End If
            Else
                RaiseEvent CellValueChanged(Me, cellValueChangeEventArgs)
            End If
        End Sub

        ''' <summary>
        ''' Called when a group got added
        ''' </summary>
        ''' <param name="modelRowGroupAddedEventArgs">
        ''' The argument of the event.
        ''' </param>
        Friend Sub OnRowGroupAdded(ByVal modelRowGroupAddedEventArgs As RowGroupAddedEventArgs)
            ' No ModelView is told about an added group. Only the public event or the collected
            ' list receives it.
            If Me._eventsSuspended Then
                If Me._collectingEvents Then
                    Me._collectedEvents.Add(modelRowGroupAddedEventArgs)
                End If
            Else
                RaiseEvent RowGroupAdded(Me, modelRowGroupAddedEventArgs)
            End If
        End Sub

        ''' <summary>
        ''' Called when a group got replaced
        ''' </summary>
        ''' <param name="modelRowGroupReplacedEventArgs">
        ''' The argument of the event.
        ''' </param>
        Friend Sub OnRowGroupReplaced(ByVal modelRowGroupReplacedEventArgs As RowGroupReplacedEventArgs)
            ' Views are updated before the suspension check, so they stay in step even when the
            ' public event is held back or dropped.
            For Each view As ModelView In Me.ModelViews
                view.OnRowGroupReplaced(modelRowGroupReplacedEventArgs)
            Next

            If Me._eventsSuspended Then
                If Me._collectingEvents Then
                    Me._collectedEvents.Add(modelRowGroupReplacedEventArgs)
                End If
            Else
                RaiseEvent RowGroupReplaced(Me, modelRowGroupReplacedEventArgs)
            End If
        End Sub

        ''' <summary>
        ''' Called when a group got removed
        ''' </summary>
        ''' <param name="modelRowGroupRemovedEventArgs">
        ''' The argument of the event.
        ''' </param>
        Friend Sub OnRowGroupRemoved(ByVal modelRowGroupRemovedEventArgs As RowGroupRemovedEventArgs)
            ' Group removal raises no internal event, so the views are the only receivers that
            ' always hear of it.
            For Each view As ModelView In Me.ModelViews
                view.OnRowGroupRemoved(modelRowGroupRemovedEventArgs)
            Next

            If Me._eventsSuspended Then
                If Me._collectingEvents Then
                    Me._collectedEvents.Add(modelRowGroupRemovedEventArgs)
                End If
            Else
                RaiseEvent RowGroupRemoved(Me, modelRowGroupRemovedEventArgs)
            End If
        End Sub

        ''' <summary>
        ''' Called when the name of a group changed
        ''' </summary>
        ''' <param name="modelRowGroupNameChangedEventargs">
        ''' The arguments of the event.
        ''' </param>
        Friend Sub OnRowGroupNameChanged(ByVal modelRowGroupNameChangedEventargs As RowGroupNameChangedEventArgs)
            ' Renames of temporary groups are neither raised nor added to _collectedEvents, so no
            ' subscriber ever learns of them.
            If modelRowGroupNameChangedEventargs.Group.IsTemporary Then
                Return
            End If

            ' No ModelView is notified of renames. Only the public event or the collected list
            ' sees them.
            If Me._eventsSuspended Then
                If Me._collectingEvents Then
                    Me._collectedEvents.Add(modelRowGroupNameChangedEventargs)
                End If
            Else
                RaiseEvent RowGroupNameChanged(Me, modelRowGroupNameChangedEventargs)
            End If
        End Sub




    End Class
End Namespace
