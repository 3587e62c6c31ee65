Imports Belritro.Simplebim.Developer.Core.DataCube
Imports System.Drawing
Imports Infragistics.Win.UltraWinCalcManager
Imports Belritro.Lorrevan.Developer.Core.DataCube
Imports Belritro.Lorrevan.Developer.Core.DataCube.Settings
Imports Belritro.Lorrevan.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Lorrevan.Developer.Core.DataCube.DataModel.Classifications
Imports Belritro.Lorrevan.Developer.Core.DataCube.DataModel.RowGroups
Imports Belritro.Lorrevan.Developer.Core.DataCube.Identification
Imports Belritro.Lorrevan.Developer.Core.DataCube.DataModel.Calculation
Imports Belritro.Lorrevan.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.Lorrevan.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Lorrevan.Developer.Core.DataCube.DataModelView
Imports Belritro.Lorrevan.Developer.Core.DataCube.DataModel.Colorings
Imports Belritro.Lorrevan.Developer.Core.DataCube.Views.Core
Imports Belritro.Lorrevan.Developer.Core.DataCube.DataModel.Tagging

Imports Belritro.Lorrevan.Developer.Core.DataCube.Primitives
Imports Belritro.Lorrevan.Developer.Core.DataCube.Views
Imports Belritro.Lorrevan.Developer.Core.DataCube.Views.Base
Imports Belritro.Lorrevan.Developer.Core.DataCube.Views.Interactors

Namespace Global.Belritro.Lorrevan.Developer.Core.DataCube.DataModel

''' <content>
''' Defines the Model class.
''' </content>
Partial Public NotInheritable Class Model
    Implements IDisposable
    Implements IWithAppearance3D
    Implements IWithAppearance2D
    Implements IComparable(Of Model)

#Region " Delegates "

    ''' <summary>
    ''' Every handler here takes the sender typed as Model rather than Object, so subscribers get
    ''' the model without a cast. These are public signatures: changing a parameter type breaks
    ''' every handler bound to them.
    ''' </summary>
    Public Delegate Sub Actor2DGeometryChangedEventHandler(sender As Model, e As Actor2DGeometryChangedEventArgs)
    Public Delegate Sub Actor2DTransformationChangedEventHandler(sender As Model, e As Actor2DTransformationChangedEventArgs)
    Public Delegate Sub Actor3DGeometryChangedEventHandler(sender As Model, e As Actor3DGeometryChangedEventArgs)
    Public Delegate Sub Actor3DTransformationChangedEventHandler(sender As Model, e As Actor3DTransformationChangedEventArgs)
    ''' <summary>
    ''' Each Friend delegate in this region mirrors a Public one with the same arguments type.
    ''' Library code can then subscribe to a channel that outside callers cannot see, using the same
    ''' arguments class. When a public signature changes, its internal twin has to change with it.
    ''' </summary>
    Friend Delegate Sub ColumnClassificationAddedInternalEventHandler(sender As Model, e As ColumnClassificationAddedEventArgs)
    ''' <summary>
    ''' The arguments type names use "Change", not "Changed", here and for ModelChangeEventArgs and
    ''' RowGroupPropertyValueChangeEventArgs.
    ''' </summary>
    Public Delegate Sub CellValueChangedEventHandler(sender As Model, e As CellValueChangeEventArgs)
    Public Delegate Sub ColumnAddedEventHandler(sender As Model, e As ColumnAddedEventArgs)
    Public Delegate Sub ColumnClassificationAddedEventHandler(sender As Model, e As ColumnClassificationAddedEventArgs)
    Public Delegate Sub ColumnClassificationRemovedEventHandler(sender As Model, e As ColumnClassificationRemovedEventArgs)
    Public Delegate Sub ColumnConvertedEventHandler(sender As Model, e As ColumnConvertedEventArgs)
    Public Delegate Sub ColumnIdentityAddedEventHandler(sender As Model, e As ColumnIdentityAddedEventArgs)
    Public Delegate Sub ColumnIdentityRemovedEventHandler(sender As Model, e As ColumnIdentityRemovedEventArgs)
    Public Delegate Sub ColumnRemovedEventHandler(sender As Model, e As ColumnRemovedEventArgs)
    ''' <summary>
    ''' Plain EventArgs, so handlers learn which model was disposed only from the sender.
    ''' </summary>
    Public Delegate Sub DisposedEventHandler(sender As Model, e As EventArgs)
    Friend Delegate Sub ColumnRemovedInternalEventHandler(sender As Model, e As ColumnRemovedEventArgs)
    Friend Delegate Sub ColumnClassificationRemovedInternalEventHandler(sender As Model, e As ColumnClassificationRemovedEventArgs)
    Friend Delegate Sub CellValueChangedInternalEventHandler(sender As Model, e As CellValueChangeEventArgs)
    Friend Delegate Sub TableRemovedInternalEventHandler(sender As Model, e As TableRemovedEventArgs)
    Public Delegate Sub ModelChangedEventHandler(sender As Model, e As ModelChangeEventArgs)
    Friend Delegate Sub ColumnAddedInternalEventHandler(sender As Model, e As ColumnAddedEventArgs)
    Friend Delegate Sub RowAddedInternalEventHandler(sender As Model, e As RowAddedEventArgs)
    Public Delegate Sub RowAddedEventHandler(sender As Model, e As RowAddedEventArgs)
    ''' <summary>
    ''' Row group and actor events have no internal counterpart, so library code subscribes to them
    ''' through the public delegates.
    ''' </summary>
    Public Delegate Sub RowGroupAddedEventHandler(sender As Model, e As RowGroupAddedEventArgs)
    Public Delegate Sub RowGroupCategoryAddedEventHandler(sender As Model, e As RowGroupCategoryAddedEventArgs)
    Public Delegate Sub RowGroupCategoryRemovedEventHandler(sender As Model, e As RowGroupCategoryRemovedEventArgs)
    Public Delegate Sub RowGroupClassificationChangedEventHandler(sender As Model, e As RowGroupClassificationChangedEventArgs)
    Public Delegate Sub RowGroupCollectRowsFromChildGroupsChangedEventHandler(sender As Model, e As RowGroupCollectRowsFromChildGroupsChangedEventArgs)
    Public Delegate Sub RowGroupNameChangedEventHandler(sender As Model, e As RowGroupNameChangedEventArgs)
    ''' <summary>
    ''' Unlike the other row group events, this one carries plain EventArgs. The handler is not told
    ''' which group changed parent and has to work that out from the model.
    ''' </summary>
    Public Delegate Sub RowGroupParentChangedEventHandler(sender As Model, e As EventArgs)
    Public Delegate Sub RowGroupPropertyValueChangedEventHandler(sender As Model, e As RowGroupPropertyValueChangeEventArgs)
    Public Delegate Sub RowGroupRemovedEventHandler(sender As Model, e As RowGroupRemovedEventArgs)
    Public Delegate Sub RowGroupReplacedEventHandler(sender As Model, e As RowGroupReplacedEventArgs)
    Public Delegate Sub RowGroupRowsAddedEventHandler(sender As Model, e As RowGroupRowsAddedEventArgs)
    Public Delegate Sub RowGroupRowsClearedEventHandler(sender As Model, e As RowGroupRowsClearedEventArgs)
    Public Delegate Sub RowGroupRowsRemovedEventHandler(sender As Model, e As RowGroupRowsRemovedEventArgs)
    Public Delegate Sub RowGroupRowsSetEventHandler(sender As Model, e As RowGroupRowsSetEventArgs)
    Public Delegate Sub RowGroupRuleChangedEventHandler(sender As Model, e As RowGroupRuleChangedEventArgs)
    Public Delegate Sub RowRemovedEventHandler(sender As Model, e As RowRemovedEventArgs)
    Public Delegate Sub TableAddedEventHandler(sender As Model, e As TableAddedEventArgs)
    Public Delegate Sub TableClassificationAddedEventHandler(sender As Model, e As TableClassificationAddedEventArgs)
    Public Delegate Sub TableClassificationRemovedEventHandler(sender As Model, e As TableClassificationRemovedEventArgs)
    Public Delegate Sub TableIdentityAddedEventHandler(sender As Model, e As TableIdentityAddedEventArgs)
    Public Delegate Sub TableIdentityRemovedEventHandler(sender As Model, e As TableIdentityRemovedEventArgs)
    Public Delegate Sub TableRemovedEventHandler(sender As Model, e As TableRemovedEventArgs)
    Friend Delegate Sub ColumnConvertedInternalEventHandler(sender As Model, e As ColumnConvertedEventArgs)
    Friend Delegate Sub TableClassificationRemovedInternalEventHandler(sender As Model, e As TableClassificationRemovedEventArgs)
    Friend Delegate Sub TableIdentityRemovedInternalEventHandler(sender As Model, e As TableIdentityRemovedEventArgs)
    Friend Delegate Sub ColumnIdentityRemovedInternalEventHandler(sender As Model, e As ColumnIdentityRemovedEventArgs)
    Friend Delegate Sub RowRemovedInternalEventHandler(sender As Model, e As RowRemovedEventArgs)
    Friend Delegate Sub TableIdentityAddedInternalEventHandler(sender As Model, e As TableIdentityAddedEventArgs)
    Friend Delegate Sub ColumnIdentityAddedInternalEventHandler(sender As Model, e As ColumnIdentityAddedEventArgs)
    Friend Delegate Sub TableAddedInternalEventHandler(sender As Model, e As TableAddedEventArgs)
    Friend Delegate Sub TableClassificationAddedInternalEventHandler(sender As Model, e As TableClassificationAddedEventArgs)

#End Region 'Delegates

End Class 'Model

''' <summary>
''' Contains the arguments for a model event.
''' </summary>
Public Class ModelEventArgs
    Inherits EventArgs

#Region " Constructor "

    ''' <summary>
    ''' Creates a new instance of the ModelEventArgs class.
    ''' </summary>
    ''' <param name="modelKey">The key of the Model to which the event refers.</param>
    Friend Sub New(modelKey As ModelKey)
        ' The constructor is Friend, so only this library creates these arguments. The key is
        ' stored as given, with no validation.
        Me._modelKey = modelKey
    End Sub

#End Region 'Constructor

#Region " Properties "

    ''' <summary>
    ''' Gets the key of the Model to which the event refers.
    ''' </summary>
    ''' <value>A ModelKey object.</value>
    Public ReadOnly Property ModelKey() As ModelKey
        Get
            ' Returns the same key that was passed to the constructor.
            Return Me._modelKey
        End Get
    End Property 'ModelKey

#End Region 'Properties

#Region " Data "

    ''' <summary>
    ''' Assigned only in the constructor and never reassigned in this class, so the key stays fixed
    ''' for the life of the arguments object. The field is not declared ReadOnly, so that rule holds
    ''' only by convention.
    ''' </summary>
    Dim _modelKey As ModelKey

#End Region 'Data

End Class 'ModelEventArgs

End Namespace 'DataModel
