Imports System.Collections.ObjectModel
Imports System.Runtime.CompilerServices
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace DataModelView

''' -----------------------------------------------------------------------------
''' Project	 : jalroNia.Core.DataCube
''' Class	 : DataModelView.ModelViewReloadEventArgs
''' -----------------------------------------------------------------------------
''' <summary>
''' Event data object for <seealso cref="ModelView.Reloaded"/>.
''' </summary>
''' -----------------------------------------------------------------------------
Public NotInheritable Class ModelViewReloadEventArgs
    Inherits EventArgs

#Region "Fields"
    Private _AddedToScopeTables As List(Of TableKey)
    Private _RemovedFromScopeTables As List(Of TableKey)
    Private _RemainedInScopeTables As List(Of TableViewReloadResult)
#End Region

#Region "Constructor"
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Sub New(ByVal addedToScopeTables As List(Of TableKey),
                   ByVal removedFromScopeTables As List(Of TableKey),
                   ByVal remainingInScopeTables As List(Of TableViewReloadResult),
                   ByVal geometryChanged As Boolean)
        ' The lists are stored by reference and not copied. AsReadOnly only wraps them, so later
        ' changes by the caller show through the properties.
        _AddedToScopeTables = addedToScopeTables
        _RemovedFromScopeTables = removedFromScopeTables
        _RemainedInScopeTables = remainingInScopeTables
        ' Nothing ties this flag to the three table lists, so a reload can report a geometry
        ' change even when all lists are empty.
        _GeometryChanged = geometryChanged
    End Sub

#End Region

#Region "Public Properties"
    ''' <summary>
    ''' Enumerates the <seealso cref="TableKey"/> of newly added <seealso cref="TableView"/> after <seealso cref="ModelView.Reloaded"/>
    ''' </summary>
    Public ReadOnly Property AddedToScopeTables As ReadOnlyCollection(Of TableKey)
        Get
            ' A new read-only wrapper is built on each read. If a list passed to the constructor
            ' was Nothing, the failure comes here and not at construction.
            Return _AddedToScopeTables.AsReadOnly
        End Get
    End Property
    ''' <summary>
    ''' Enumerates the <seealso cref="TableKey"/> of removed <seealso cref="TableView"/> after <seealso cref="ModelView.Reloaded"/>
    ''' </summary>
    Public ReadOnly Property RemovedFromScopeTables As ReadOnlyCollection(Of TableKey)
        Get
            Return _RemovedFromScopeTables.AsReadOnly
        End Get
    End Property
    ''' <summary>
    ''' Enumerates the reload results of TableViews that remained in <seealso cref="ModelScope"/> after <seealso cref="ModelView.Reloaded"/>
    ''' </summary>
    Public ReadOnly Property RemainingInScopeTables As ReadOnlyCollection(Of TableViewReloadResult)
        Get
            Return _RemainedInScopeTables.AsReadOnly
        End Get
    End Property
    ''' <summary>
    ''' Indicates whether the <seealso cref="ReferenceGeometry.Appearance3D"/> of the <seealso cref="ModelView"/> have changed.
    ''' </summary>
    ''' <remarks>This can either be caused by changes to the geometry of the object, the asset location or by an re-classification of the object's key.</remarks>
    Public ReadOnly Property GeometryChanged As Boolean
#End Region

End Class

''' -----------------------------------------------------------------------------
''' Project	 : jalroNia.Core.DataCube
''' Class	 : DataModelView.ModelViewChangeEventArgs
''' -----------------------------------------------------------------------------
''' <summary>
''' Event data object for <seealso cref="ModelView.ModelViewChanged"/>.
''' </summary>
''' -----------------------------------------------------------------------------
Public Class ModelViewChangeEventArgs
    Inherits EventArgs

#Region "Fields"
    ''' <summary>
    ''' Holds mixed EventArgs subtypes in the order they were added. Consumers tell them apart by
    ''' type.
    ''' </summary>
    Private _ModelViewChangeEvents As List(Of EventArgs)
#End Region

#Region "Constructor"
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Sub New()
        ' Starts empty, so ModelViewChangeEvents is never Nothing, even when no change was
        ' recorded.
        _ModelViewChangeEvents = New List(Of EventArgs)
    End Sub
#End Region

#Region "Public Properties"

    ''' <summary>
    ''' <c>True</c> if there are any <seealso cref="RowViewAppearance3DOverrideEventArgs"/> in <seealso cref="ModelViewChangeEvents"/>
    ''' </summary>
    Private _HasRowViewAppearanceEvents As Boolean

    ''' <summary>
    ''' Enumerates all ModelView changes.
    ''' </summary>
    Public ReadOnly Property ModelViewChangeEvents As ReadOnlyCollection(Of EventArgs)
        Get
            ' The wrapper reads the live list, so a collection taken earlier also shows events
            ' added later.
            Return _ModelViewChangeEvents.AsReadOnly
        End Get
    End Property

    ''' <summary>
    ''' <c>True</c> if there are any <seealso cref="RowViewAppearance3DOverrideEventArgs"/> in <seealso cref="ModelViewChangeEvents"/>
    ''' </summary>
    Public ReadOnly Property HasRowViewAppearanceEvents As Boolean
        Get
            Return _HasRowViewAppearanceEvents
        End Get
    End Property

    ''' <summary>
    ''' Adds an EventArg to <seealso cref="ModelViewChangeEvents"/>.
    ''' Updates <seealso cref="HasRowViewAppearanceEvents"/>.
    ''' </summary>
    ''' <param name="changeEvent">The change event to add.</param>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Sub AddModelViewChangedEvent(ByVal changeEvent As EventArgs)
        ' Events are only ever appended, never removed, so the flag below can be set once and
        ' never needs to be reset.
        _ModelViewChangeEvents.Add(changeEvent)
        ' Gives HasRowViewAppearanceEvents without scanning the list. TypeOf also matches
        ' subclasses, since the appearance event class is not NotInheritable, and a Nothing entry
        ' leaves the flag unchanged.
        If TypeOf changeEvent Is RowViewAppearance3DOverrideEventArgs Then
            _HasRowViewAppearanceEvents = True
        End If
    End Sub

#End Region

End Class

End Namespace
