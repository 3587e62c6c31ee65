Imports System.Runtime.CompilerServices
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace DataModelView

''' -----------------------------------------------------------------------------
''' Project	 : jalroNia.Core.DataCube
''' Class	 : DataModelView.RowViewRemovedEventArgs
''' -----------------------------------------------------------------------------
''' <summary>
''' Event data object for <seealso cref="RowViewCollection.RowViewRemoved"/>.
''' </summary>
''' -----------------------------------------------------------------------------
Public Class RowViewRemovedEventArgs
    Inherits EventArgs

#Region "Fields"
    ''' <summary>
    ''' The removed row is identified only by its table and row keys, since the RowView itself is no
    ''' longer part of the view.
    ''' </summary>
    Private _TableKey As TableKey
    Private _RowKey As RowKey
#End Region

#Region "Constructor"
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Sub New(ByVal tableKey As TableKey, ByVal rowKey As RowKey, ByVal wasFilteredIn As Boolean)
        _TableKey = tableKey
        _RowKey = rowKey
        ' _WasFilteredIn backs the ReadOnly auto-property WasFilteredIn and holds the status from
        ' just before removal.
        _WasFilteredIn = wasFilteredIn
    End Sub

#End Region

#Region "Public Properties"
    ''' <summary>
    ''' The <seealso cref="TableKey"/> that got remved from the <seealso cref="ModelView"/>.
    ''' </summary>
    Public ReadOnly Property TableKey As TableKey
        Get
            Return _TableKey
        End Get
    End Property

    ''' <summary>
    ''' The <seealso cref="RowKey"/> that got remved from the <seealso cref="ModelView"/>.
    ''' </summary>
    Public ReadOnly Property RowKey As RowKey
        Get
            Return _RowKey
        End Get
    End Property

    ''' <summary>
    ''' Indicates whether the <see cref="RowView"/> was filtered in or not before it was removed.
    ''' </summary>
    Public ReadOnly Property WasFilteredIn As Boolean
#End Region

End Class
''' -----------------------------------------------------------------------------
''' Project	 : jalroNia.Core.DataCube
''' Class	 : DataModelView.RowViewAddedEventArgs
''' -----------------------------------------------------------------------------
''' <summary>
''' Event data object for <seealso cref="RowViewCollection.RowViewAdded"/>.
''' </summary>
''' -----------------------------------------------------------------------------
Public Class RowViewAddedEventArgs
    Inherits EventArgs

#Region "Fields"
    Private _Item As RowView
#End Region

#Region "Constructor"
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Sub New(ByVal item As RowView, ByVal isFilteredIn As Boolean)
        _Item = item
        ' Filtered-in status is passed in separately from the RowView, so it reflects the moment
        ' the row was added.
        _IsFilteredIn = isFilteredIn
    End Sub
#End Region

#Region "Public Properties"
    ''' <summary>
    ''' The <seealso cref="RowView"/> that was added to the <seealso cref="ModelView"/>.
    ''' </summary>
    Public ReadOnly Property RowView As RowView
        Get
            Return _Item
        End Get
    End Property
    ''' <summary>
    ''' The <seealso cref="TableKey"/> of the <seealso cref="RowView"/> that was added to the <seealso cref="ModelView"/>.
    ''' </summary>
    Public ReadOnly Property TableKey As TableKey
        Get
            ' Worked out from the RowView on each read rather than stored, so item must not be
            ' Nothing when these key properties are read.
            Return _Item.Table.Key
        End Get
    End Property

    ''' <summary>
    ''' The <seealso cref="RowKey"/> of the <seealso cref="RowView"/> that was added to the <seealso cref="ModelView"/>.
    ''' </summary>
    Public ReadOnly Property RowKey As RowKey
        Get
            Return _Item.Key
        End Get
    End Property
    ''' <summary>
    ''' Indicates whether the <see cref="RowView"/> is filtered in or not.
    ''' </summary>
    Public ReadOnly Property IsFilteredIn As Boolean
#End Region

End Class
''' -----------------------------------------------------------------------------
''' Project	 : jalroNia.Core.DataCube
''' Class	 : DataModelView.RowViewAppearance3DOverrideEventArgs
''' -----------------------------------------------------------------------------
''' <summary>
''' Event that indicates that <seealso cref="RowView.Appearance3DOverride"/> has changed for at least 1 RowView of the Model.
''' </summary>
''' -----------------------------------------------------------------------------
Public Class RowViewAppearance3DOverrideEventArgs
    Inherits EventArgs

#Region "Fields"
    ''' <summary>
    ''' Nothing here means the override was removed. There is no separate flag, so OverrideRemoved
    ''' and OverrideSet depend only on this field.
    ''' </summary>
    Private _Appearance As Appearance3D

#End Region

#Region "Constructor"
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Sub New(ByVal appearance As Appearance3D, ByVal rows As RowViewCollection)
        ' Passing Nothing as appearance has the same result as the removal constructor below, and
        ' the event reports OverrideRemoved.
        _Appearance = appearance
        ' All rows in this collection share the one Appearance (or its removal), so listeners can
        ' apply a single change to the whole collection.
        _Rows = rows
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Sub New(ByVal rows As RowViewCollection)
        _Appearance = Nothing
        _Rows = rows
    End Sub
#End Region

#Region "Public Properties"
    ''' <summary>
    ''' Indicates whether the <see cref="RowView.Appearance3DOverride"/> of the <seealso cref="Rows"/> has been removed.
    ''' </summary>
    ''' <remarks>Either this or <seealso cref="OverrideSet"/> is always <c>True</c>.</remarks>
    Public ReadOnly Property OverrideRemoved As Boolean
        Get
            ' Exactly one of OverrideRemoved and OverrideSet is True, since OverrideSet is defined
            ' as the negation of this.
            Return (_Appearance Is Nothing)
        End Get
    End Property
    ''' <summary>
    ''' Indicates whether the <see cref="RowView.Appearance3DOverride"/> of the <seealso cref="Rows"/> has been set.
    ''' </summary>
    Public ReadOnly Property OverrideSet As Boolean
        Get
            Return Not OverrideRemoved
        End Get
    End Property

    ''' <summary>
    ''' The <seealso cref="Appearance3D"/> that was applied to the <see cref="RowView"/> 
    ''' or <c>Nothing</c>, if the appearance was removed.
    ''' </summary>
    Public ReadOnly Property Appearance As Appearance3D
        Get
            Return _Appearance
        End Get
    End Property

    ''' <summary>
    ''' The <seealso cref="RowViewCollection"/> that have changed. They share the <seealso cref="Appearance"/>
    ''' </summary>
    Public ReadOnly Property Rows As RowViewCollection

#End Region

End Class


''' -----------------------------------------------------------------------------
''' Project	 : jalroNia.Core.DataCube
''' Class	 : DataModelView.RowViewClassificationEventArgs
''' -----------------------------------------------------------------------------
''' <summary>
''' Event that is raised, when a <seealso cref="ClassificationBase"/> was added/removed to a specific list of <seealso cref="RowView"/>.
''' </summary>
''' -----------------------------------------------------------------------------
Public NotInheritable Class RowViewClassificationEventArgs
    Inherits EventArgs

#Region "Fields"
    Private _Classification As ClassificationBase
#End Region

#Region "Constructor"
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Sub New(ByVal classification As ClassificationBase, ByVal rows As RowViewCollection, ByVal added As Boolean)
        _Classification = classification
        _Rows = rows
        ' _ClassificationWasAdded backs the ReadOnly auto-property. A single flag covers both
        ' cases, so an event is always either an add or a remove, never both or neither.
        _ClassificationWasAdded = added
    End Sub

#End Region

#Region "Public Properties"
    ''' <summary>
    ''' The affected <seealso cref="ClassificationBase"/>.
    ''' </summary>
    Public ReadOnly Property Classification As ClassificationBase
        Get
            Return _Classification
        End Get
    End Property

    ''' <summary>
    ''' The list of <seealso cref="RowView"/>, which <seealso cref="ClassificationBase"/> was changed.
    ''' </summary>
    Public ReadOnly Property Rows As RowViewCollection

    ''' <summary>
    ''' Indicates whether the <seealso cref="ClassificationBase"/> was added to the list of <seealso cref="RowView"/>.
    ''' </summary>
    Public ReadOnly Property ClassificationWasAdded As Boolean

    ''' <summary>
    ''' Indicates whether the <seealso cref="ClassificationBase"/> was removed from the list of <seealso cref="RowView"/>.
    ''' </summary>
    Public ReadOnly Property ClassificationWasRemoved As Boolean
        Get
            ' Always the opposite of ClassificationWasAdded. Changing one without the other would
            ' break that pairing.
            Return Not _ClassificationWasAdded
        End Get
    End Property
#End Region

End Class


End Namespace
