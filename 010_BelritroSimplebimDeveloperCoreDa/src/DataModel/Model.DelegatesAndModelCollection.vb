' Declares the event-handler delegate types that Model uses to report changes to its tables,
' columns, rows, row groups, cells and its own disposal, and defines two supporting types.
' ModelCollection stores Model objects keyed by each model's own key. ModelItemBase is the common
' base for items that belong to a Model: it stores the owning model when it is constructed and
' reaches the Cube through that model. A derived item should call DisposeBase only when it is
' finished with its owner, because after that call the Model and Cube properties lose their path
' back to the model.
Imports System.ComponentModel
Imports Belritro.simplebim.Developer.Core.DataCube.Collections
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.simplebim.Developer.Core.Units

Namespace DataModel
    ''' <summary>
    ''' The subset of a Cube that contains consistent data.
    ''' </summary>
    Partial Public NotInheritable Class Model
        Implements IDisposable
        Implements IWithAppearance3D
        Implements IComparable(Of Model)

        ''' <summary>
        ''' Several notifications are declared twice with identical signatures: a Friend delegate
        ''' whose name ends in Internal, and a Public one. Examples are table and column identity,
        ''' classification, add and remove, row add and remove, column conversion, and cell value
        ''' change. This lets Friend events outside the public API carry the same event-args types.
        ''' </summary>
        Friend Delegate Sub TableIdentityAddedInternalEventHandler(sender As Model, e As TableIdentityAddedEventArgs)
        Friend Delegate Sub ColumnIdentityAddedInternalEventHandler(sender As Model, e As ColumnIdentityAddedEventArgs)
        ''' <summary>
        ''' Every handler receives the Model itself as the sender, not Object, so subscribers can
        ''' use the model without casting.
        ''' </summary>
        Public Delegate Sub CellValueChangedEventHandler(sender As Model, e As CellValueChangeEventArgs)
        Public Delegate Sub ColumnAddedEventHandler(sender As Model, e As ColumnAddedEventArgs)
        Public Delegate Sub ColumnClassificationAddedEventHandler(sender As Model, e As ColumnClassificationAddedEventArgs)
        Public Delegate Sub ColumnClassificationRemovedEventHandler(sender As Model, e As ColumnClassificationRemovedEventArgs)
        Public Delegate Sub ColumnConvertedEventHandler(sender As Model, e As ColumnConvertedEventArgs)
        Public Delegate Sub ColumnIdentityAddedEventHandler(sender As Model, e As ColumnIdentityAddedEventArgs)
        Public Delegate Sub ColumnIdentityRemovedEventHandler(sender As Model, e As ColumnIdentityRemovedEventArgs)
        Public Delegate Sub ColumnRemovedEventHandler(sender As Model, e As ColumnRemovedEventArgs)
        Public Delegate Sub DisposedEventHandler(sender As Model, e As EventArgs)
        Friend Delegate Sub TableIdentityRemovedInternalEventHandler(sender As Model, e As TableIdentityRemovedEventArgs)
        Friend Delegate Sub ColumnClassificationRemovedInternalEventHandler(sender As Model, e As ColumnClassificationRemovedEventArgs)
        Friend Delegate Sub ColumnAddedInternalEventHandler(sender As Model, e As ColumnAddedEventArgs)
        Public Delegate Sub ModelChangedEventHandler(sender As Model, e As ModelChangeEventArgs)
        Friend Delegate Sub ColumnRemovedInternalEventHandler(sender As Model, e As ColumnRemovedEventArgs)
        Public Delegate Sub RowAddedEventHandler(sender As Model, e As RowAddedEventArgs)
        Public Delegate Sub RowGroupAddedEventHandler(sender As Model, e As RowGroupAddedEventArgs)
        Public Delegate Sub RowGroupCategoryAddedEventHandler(sender As Model, e As RowGroupCategoryAddedEventArgs)
        Public Delegate Sub RowGroupCategoryRemovedEventHandler(sender As Model, e As RowGroupCategoryRemovedEventArgs)
        Public Delegate Sub RowGroupClassificationChangedEventHandler(sender As Model, e As RowGroupClassificationChangedEventArgs)
        Public Delegate Sub RowGroupCollectRowsFromChildGroupsChangedEventHandler(sender As Model, e As RowGroupCollectRowsFromChildGroupsChangedEventArgs)
        Public Delegate Sub RowGroupNameChangedEventHandler(sender As Model, e As RowGroupNameChangedEventArgs)
        ''' <summary>
        ''' Unlike the other row-group delegates, this one carries a plain EventArgs, so handlers
        ''' get no detail about which group changed or what its new parent is.
        ''' </summary>
        Public Delegate Sub RowGroupParentChangedEventHandler(sender As Model, e As EventArgs)
        Public Delegate Sub RowGroupRemovedEventHandler(sender As Model, e As RowGroupRemovedEventArgs)
        Public Delegate Sub RowGroupReplacedEventHandler(sender As Model, e As RowGroupReplacedEventArgs)
        Public Delegate Sub RowGroupRowsAddedEventHandler(sender As Model, e As RowGroupRowsAddedEventArgs)
        Public Delegate Sub RowGroupRowsClearedEventHandler(sender As Model, e As RowGroupRowsClearedEventArgs)
        Public Delegate Sub RowGroupRowsRemovedEventHandler(sender As Model, e As RowGroupRowsRemovedEventArgs)
        Public Delegate Sub RowGroupRowsSetEventHandler(sender As Model, e As RowGroupRowsSetEventArgs)
        Public Delegate Sub RowRemovedEventHandler(sender As Model, e As RowRemovedEventArgs)
        Friend Delegate Sub RowRemovedInternalEventHandler(sender As Model, e As RowRemovedEventArgs)
        Public Delegate Sub TableAddedEventHandler(sender As Model, e As TableAddedEventArgs)
        Public Delegate Sub TableClassificationAddedEventHandler(sender As Model, e As TableClassificationAddedEventArgs)
        Public Delegate Sub TableClassificationRemovedEventHandler(sender As Model, e As TableClassificationRemovedEventArgs)
        Public Delegate Sub TableIdentityAddedEventHandler(sender As Model, e As TableIdentityAddedEventArgs)
        Public Delegate Sub TableIdentityRemovedEventHandler(sender As Model, e As TableIdentityRemovedEventArgs)
        Public Delegate Sub TableRemovedEventHandler(sender As Model, e As TableRemovedEventArgs)
        Friend Delegate Sub CellValueChangedInternalEventHandler(sender As Model, e As CellValueChangeEventArgs)
        Friend Delegate Sub TableClassificationRemovedInternalEventHandler(sender As Model, e As TableClassificationRemovedEventArgs)
        Friend Delegate Sub TableRemovedInternalEventHandler(sender As Model, e As TableRemovedEventArgs)
        Friend Delegate Sub ColumnClassificationAddedInternalEventHandler(sender As Model, e As ColumnClassificationAddedEventArgs)
        Friend Delegate Sub TableAddedInternalEventHandler(sender As Model, e As TableAddedEventArgs)
        Friend Delegate Sub ColumnIdentityRemovedInternalEventHandler(sender As Model, e As ColumnIdentityRemovedEventArgs)
        Friend Delegate Sub ColumnConvertedInternalEventHandler(sender As Model, e As ColumnConvertedEventArgs)
        Friend Delegate Sub TableClassificationAddedInternalEventHandler(sender As Model, e As TableClassificationAddedEventArgs)
        Friend Delegate Sub RowAddedInternalEventHandler(sender As Model, e As RowAddedEventArgs)
    End Class
    ''' <summary>
    ''' Represents a collection of Model objects
    ''' </summary>
    Public Class ModelCollection
        Inherits ChainedKeyedCollection(Of ModelKey, Model)

        ''' <summary>
        ''' The collection asks each model for its own Key rather than storing a separate key, so
        ''' lookups by ModelKey depend on what Model.Key returns at the moment of the lookup.
        ''' </summary>
        Protected Overrides Function GetKeyForItem(ByVal item As Model) As ModelKey
            Return item.Key
        End Function
        ''' <summary>
        ''' Creates an empty collection.
        ''' </summary>
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Builds the collection from an existing sequence of models. A seed of Nothing fails in
        ''' the For Each with a NullReferenceException, and an empty seed produces an empty
        ''' collection.
        ''' </summary>
        Public Sub New(seed As IEnumerable(Of Model))
            MyBase.New()
            ' Models are added one at a time in the order the seed enumerates them, so each one
            ' goes through the base collection's normal Add path.
            For Each i In seed
                Me.Add(i)
            Next
        End Sub
    End Class
    ''' <summary>
    ''' Base class for objects owned by a Model. Derived classes supply the name, description and
    ''' source identity, while this class holds the link to the owner.
    ''' </summary>
    Public MustInherit Class ModelItemBase
        ''' <summary>
        ''' The owning model. It is set once in the constructor and cleared only by DisposeBase.
        ''' </summary>
        Private _parent As Model
        Public MustOverride ReadOnly Property Name() As String
        Public MustOverride ReadOnly Property Description() As String
        Public MustOverride ReadOnly Property SourceIdentity() As IdentityBase
        ''' <summary>
        ''' Initializes the class and defines the model object to which the current object belongs.
        ''' </summary>
        ''' <param name="parent"></param>
        Friend Sub New(ByVal parent As Model)
            MyBase.New()
            ' The constructor is Friend, so only code in this assembly can create a derived item
            ' and supply its parent. A parent of Nothing is stored as given.
            Me._parent = parent
        End Sub
        ''' <summary>
        ''' Gets a reference to the Model object to which the current ModelItem object belongs.
        ''' </summary>
        ''' <value>The parent.</value>
        Public ReadOnly Property Model() As Model
            Get
                ' Returns Nothing once DisposeBase has run.
                Return Me._parent
            End Get
        End Property
        ''' <summary>
        ''' Gets a reference to the Cube object to which the current ParentModel of the current ModelItem object belongs.
        ''' </summary>
        ''' <value>The Cube object.</value>
        Public ReadOnly Property Cube() As Cube
            Get
                ' Resolves the cube through the parent on every call rather than caching it. If
                ' the parent is Nothing, either because it was passed that way or because
                ' DisposeBase has cleared it, this throws a NullReferenceException.
                Return Me._parent.Cube
            End Get
        End Property
        ''' <summary>
        ''' Drops the reference to the owning model so a disposed item no longer holds it. After
        ''' this call, Model returns Nothing and Cube throws.
        ''' </summary>
        Protected Sub DisposeBase()
            Me._parent = Nothing
        End Sub
    End Class

End Namespace
