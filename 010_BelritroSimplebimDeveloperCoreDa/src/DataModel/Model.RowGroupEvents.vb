Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace DataModel
Partial Public NotInheritable Class Model
    Implements IDisposable
    Implements IWithAppearance3D
    Implements IWithAppearance2D
    Implements IComparable(Of Model)

    ''' <summary>
    ''' Invoked when a cell value changes in this Model. Handlers run one after another on whichever
    ''' thread raises the event, in the order they were added, and raising it with no handler
    ''' attached does nothing. The Model holds a strong reference to each handler's target, so a
    ''' listener stays reachable as long as the Model does unless it detaches with RemoveHandler.
    ''' </summary>
    Public Event CellValueChanged As CellValueChangedEventHandler

#Region "Row Group Level"

    ''' <summary>
    ''' Invoked when a RowGroup is added.
    ''' </summary>
    ''' <param name="sender">Model object where the new RowGroup was added.</param>
    ''' <param name="e">Event Data.</param>
    Public Event RowGroupAdded As RowGroupAddedEventHandler

    ''' <summary>
    ''' Invoked when a RowGroup is replaced.
    ''' </summary>
    ''' <param name="sender">Model object where the RowGroup was replaced.</param>
    ''' <param name="e">Event Data.</param>
    Public Event RowGroupReplaced As RowGroupReplacedEventHandler


    ''' <summary>
    ''' Invoked when a RowGroup is deleted.
    ''' </summary>
    ''' <param name="sender">Model object where the RowGroup was removed.</param>
    ''' <param name="e">Event Data.</param>
    Public Event RowGroupRemoved As RowGroupRemovedEventHandler

    ''' <summary>
    ''' Invoked when a RowGroup Name is changed.
    ''' </summary>
    ''' <param name="sender">Model object holding the RowGroupChanged.</param>
    ''' <param name="e">Event Data.</param>
    ''' <remarks>Name changed event.</remarks>
    Public Event RowGroupNameChanged As RowGroupNameChangedEventHandler

    ''' <summary>
    ''' Invoked when a RowGroup Classification is changed.
    ''' </summary>
    ''' <param name="sender">Model object holding the RowGroupChanged.</param>
    ''' <param name="e">Event Data.</param>
    ''' <remarks>Classification changed event.</remarks>
    Public Event RowGroupClassificationChanged As RowGroupClassificationChangedEventHandler

#End Region

#Region "Row Level"

    ''' <summary>
    ''' Invoked when a Model Contained in the RowGroup changed parent.
    ''' </summary>
    ''' <param name="sender">Model object whose Parent changed.</param>
    ''' <param name="e">Event Data.</param>
    ''' <remarks>Parent changed event.</remarks>
    Public Event RowGroupParentChanged As RowGroupParentChangedEventHandler

    ''' <summary>
    ''' Invoked when rows were added to the Model.
    ''' </summary>
    ''' <param name="sender">Model object where the Rows were added.</param>
    ''' <param name="e">Event Data.</param>
    Public Event RowGroupRowsAdded As RowGroupRowsAddedEventHandler

    ''' <summary>
    ''' Invoked when rows were removed from the Model.
    ''' </summary>
    ''' <param name="sender">Model object where the Rows were removed.</param>
    ''' <param name="e">Event Data.</param>
    Public Event RowGroupRowsRemoved As RowGroupRowsRemovedEventHandler

#End Region


End Class
End Namespace
