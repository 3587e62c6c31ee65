Imports System.Runtime.CompilerServices
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace DataModelView

''' -----------------------------------------------------------------------------
''' Project	 : jalroNia.Core.DataCube
''' Class	 : DataModelView.RowViewGroupsClearedEventArgs
''' -----------------------------------------------------------------------------
''' <summary>
''' Event data object that indicates that the <seealso cref="RowViewGroup"/> items were cleared.
''' </summary>
''' -----------------------------------------------------------------------------
Public Class RowViewGroupsClearedEventArgs
    Inherits EventArgs

#Region "Constructor"
    ''' <summary>
    ''' Carries no data; the event alone says all groups were cleared, so a handler has to read the
    ''' group collection again to learn its new state. NoInlining keeps this constructor as its own
    ''' frame in stack traces.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Sub New()

    End Sub
#End Region

End Class

''' -----------------------------------------------------------------------------
''' Project	 : jalroNia.Core.DataCube
''' Class	 : DataModelView.RowViewGroupFilteredInClearedEventArgs
''' -----------------------------------------------------------------------------
''' <summary>
''' Event data object that indicates that the filtered-in status of the <seealso cref="RowViewGroup"/> items was cleared.
''' </summary>
''' -----------------------------------------------------------------------------
Public Class RowViewGroupFilteredInClearedEventArgs
    Inherits EventArgs

#Region "Constructor"
    ''' <summary>
    ''' Carries no data; it does not list which groups were affected, so a handler has to re-check
    ''' each group's filtered-in status itself.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Sub New()

    End Sub
#End Region

End Class

''' -----------------------------------------------------------------------------
''' Project	 : jalroNia.Core.DataCube
''' Class	 : DataModelView.RowViewGroupFilteredInStatusChangedEventArgs
''' -----------------------------------------------------------------------------
''' <summary>
''' Event that indicates that the value of <see cref="RowViewGroup.IsFilteredIn"/> has changed.
''' </summary>
''' -----------------------------------------------------------------------------
Public Class RowViewGroupFilteredInStatusChangedEventArgs
    Inherits EventArgs

#Region "Fields"
    Private _Item As RowViewGroup
#End Region

#Region "Constructor"
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Sub New(ByVal item As RowViewGroup, ByVal isFilteredIn As Boolean)
        _Item = item
        ' _IsFilteredIn is the backing field of the ReadOnly auto-property IsFilteredIn, so the
        ' status is fixed when the event data is built and never changes afterwards.
        _IsFilteredIn = isFilteredIn
    End Sub
#End Region

#Region "Public Properties"
    ''' <summary>
    ''' The <seealso cref="RowViewGroup"/> whose filtered-in status has changed.
    ''' </summary>
    Public ReadOnly Property RowViewGroup As RowViewGroup
        Get
            Return _Item
        End Get
    End Property

    ''' <summary>
    ''' Indicates whether the <see cref="RowViewGroup"/> is filtered in or not.
    ''' </summary>
    Public ReadOnly Property IsFilteredIn As Boolean
#End Region

End Class


''' -----------------------------------------------------------------------------
''' Project	 : jalroNia.Core.DataCube
''' Class	 : DataModelView.RowViewGroupAddedEventArgs
''' -----------------------------------------------------------------------------
''' <summary>
''' Event data object for <seealso cref="RowViewGroupCollection.RowViewGroupAdded"/>.
''' </summary>
''' -----------------------------------------------------------------------------
Public Class RowViewGroupAddedEventArgs
    Inherits EventArgs

#Region "Fields"
    Private _Item As RowViewGroup
#End Region

#Region "Constructor"
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Sub New(ByVal item As RowViewGroup)
        _Item = item
    End Sub
#End Region

#Region "Public Properties"
    ''' <summary>
    ''' The <seealso cref="RowViewGroup"/> that was added to the <seealso cref="ModelView"/>.
    ''' </summary>
    Public ReadOnly Property RowViewGroup As RowViewGroup
        Get
            Return _Item
        End Get
    End Property
#End Region

End Class

''' -----------------------------------------------------------------------------
''' Project	 : jalroNia.Core.DataCube
''' Class	 : DataModelView.RowViewGroupRemovedEventArgs
''' -----------------------------------------------------------------------------
''' <summary>
''' Event data object for <seealso cref="RowViewGroupCollection.RowViewGroupRemoved"/>.
''' </summary>
''' -----------------------------------------------------------------------------
Public Class RowViewGroupRemovedEventArgs
    Inherits EventArgs

#Region "Fields"
    ''' <summary>
    ''' Only the key is kept, not the group object, because the group is already gone from the view
    ''' when this is raised.
    ''' </summary>
    Private _Key As GroupKey
#End Region

#Region "Constructor"
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Sub New(ByVal key As GroupKey, ByVal wasFilteredIn As Boolean)
        _Key = key
        ' WasFilteredIn holds the status from before the removal. A handler can use it to tell
        ' whether the set of filtered-in groups shrank, without looking up a group that no longer
        ' exists.
        _WasFilteredIn = wasFilteredIn
    End Sub

#End Region

#Region "Public Properties"
    ''' <summary>
    ''' The <seealso cref="GroupKey"/> that got remved from the <seealso cref="ModelView"/>.
    ''' </summary>
    Public ReadOnly Property Key As GroupKey
        Get
            Return _Key
        End Get
    End Property

    ''' <summary>
    ''' Indicates whether the <see cref="RowViewGroup"/> was filtered in or not before it was removed.
    ''' </summary>
    Public ReadOnly Property WasFilteredIn As Boolean
#End Region

End Class

End Namespace
