Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView

Namespace Players
  ''' <summary>
  ''' Argumenty udalosti zmeny vyberu zaznamu v objektu typu RowViewCollection.
  ''' </summary>
  Public Class RowViewSelectionChangedEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' Konstruktor.
    ''' </summary>
    Friend Sub New(ByVal source As Guid, ByVal selection As RowViewCollection, ByVal added As RowViewCollection, ByVal removed As RowViewCollection,
                   ByVal removedFilteredOut As RowViewCollection, ByVal removedDisposed As RowViewCollection)
      ' The collections are stored as given, so none may be Nothing. ChangeType and the Has
      ' properties call Count on them.
      _selection = selection
      _added = added
      _removed = removed
      _removedFilteredOut = removedFilteredOut
      _removedDisposed = removedDisposed
      _resetChange = False
      _groups = Nothing
      _source = source
      _empty = False
    End Sub

    ''' <summary>
    ''' Konstruktor.
    ''' </summary>
    Friend Sub New(ByVal source As Guid, ByVal selection As RowViewCollection, ByVal added As RowViewCollection, ByVal removed As RowViewCollection,
                   ByVal removedFilteredOut As RowViewCollection, ByVal removedDisposed As RowViewCollection, ByVal group As RowViewGroup)
      _selection = selection
      _added = added
      _removed = removed
      _removedFilteredOut = removedFilteredOut
      _removedDisposed = removedDisposed
      _resetChange = False
      If group Is Nothing Then
        _groups = Nothing
      Else
        ' A single group is wrapped in a one-item collection so that HasGroup and Group read it
        ' the same way as the collection constructor.
        _groups = New RowViewGroupCollection
        _groups.Add(group)
      End If
      _source = source
      _empty = False
    End Sub

    ''' <summary>
    ''' Konstruktor.
    ''' </summary>
    Friend Sub New(ByVal source As Guid, ByVal selection As RowViewCollection, ByVal added As RowViewCollection, ByVal removed As RowViewCollection,
                   ByVal removedFilteredOut As RowViewCollection, ByVal removedDisposed As RowViewCollection, ByVal groups As RowViewGroupCollection)
      _selection = selection
      _added = added
      _removed = removed
      _removedFilteredOut = removedFilteredOut
      _removedDisposed = removedDisposed
      _resetChange = False
      _groups = groups
      _source = source
      _empty = False
    End Sub

    ''' <summary>
    ''' Konstruktor pre prazdny objekt.
    ''' </summary>
    Friend Sub New(ByVal source As Guid, ByVal empty As Boolean)
      ' Every collection is created here because ChangeType and the Has properties read Count
      ' without a Nothing check.
      _selection = New RowViewCollection
      _added = New RowViewCollection
      _removed = New RowViewCollection
      _removedFilteredOut = New RowViewCollection
      _removedDisposed = New RowViewCollection
      ' Passing False marks a reset, and passing True marks an empty change. Either way all five
      ' collections start empty.
      _resetChange = Not empty
      _groups = Nothing
      _source = source
      _empty = empty
    End Sub

    Private _selection As RowViewCollection
    Private _added As RowViewCollection
    Private _removed As RowViewCollection
    Private _removedFilteredOut As RowViewCollection
    Private _removedDisposed As RowViewCollection
    Private _resetChange As Boolean
    Private _empty As Boolean
    Private _source As Guid
    Private _groups As RowViewGroupCollection

    ''' <summary>
    ''' Typ zmeny vyberu.
    ''' </summary>
    Public ReadOnly Property ChangeType As SelectionChangeType
      Get
        ' The order of checks decides the result. Reset and Empty are tested before any count, so
        ' those arguments never report Clear, Add or Remove.
        If _resetChange Then Return SelectionChangeType.Reset
        If _empty Then Return SelectionChangeType.Empty
        ' An empty final selection reports Clear even when records were added or removed.
        If _selection.Count = 0 Then Return SelectionChangeType.Clear
        If _added.Count > 0 Then
          ' Disposed records are not counted here. Added rows plus only disposed removals give
          ' Add, not AddRemove.
          If _removed.Count > 0 OrElse _removedFilteredOut.Count > 0 Then Return SelectionChangeType.AddRemove
          Return SelectionChangeType.Add
        End If
        ' Unlike the AddRemove test, disposed records alone are enough to report Remove.
        If _removed.Count > 0 OrElse _removedFilteredOut.Count > 0 OrElse _removedDisposed.Count > 0 Then Return SelectionChangeType.Remove
        Return SelectionChangeType.None
      End Get
    End Property

    ''' <summary>
    ''' Ci je nastaveny originator.
    ''' </summary>
    Public ReadOnly Property HasSource As Boolean
      Get
        Return Not Source.Equals(Guid.Empty)
      End Get
    End Property

    ''' <summary>
    ''' Zdroj volajuci udalost. Moze byt Guid.Empty.
    ''' </summary>
    Public ReadOnly Property Source As Guid
      Get
        Return _source
      End Get
    End Property

    ''' <summary>
    ''' Ci bola zmena v ramci jednej skupiny.
    ''' </summary>
    Public ReadOnly Property HasGroup As Boolean
      Get
        ' Only exactly one group counts. A collection of two or more groups gives False, just as
        ' Nothing does.
        Return Not _groups Is Nothing AndAlso _groups.Count = 1
      End Get
    End Property

    ''' <summary>
    ''' Skupina, v ramci ktorej bola zmena vykonana. Moze byt nothing. Ak je Nothing, zmenu treba chapat ako zmenu vprostred intersection 
    ''' vsetkych skupin v ktorych je operacia filtra definovana, a ktore sa tykaju zmeneneho zoznamu.
    ''' </summary>
    Public ReadOnly Property Group As RowViewGroup
      Get
        ' Group returns Nothing whenever HasGroup is False, including when several groups were
        ' passed.
        If Not Me.HasGroup Then Return Nothing
        Return _groups.First
      End Get
    End Property

    ''' <summary>
    ''' Ci existuje vysledny selection.
    ''' </summary>
    Public ReadOnly Property HasSelection As Boolean
      Get
        Return _selection.Count > 0
      End Get
    End Property

    ''' <summary>
    ''' Vysledny selection.
    ''' </summary>
    Public ReadOnly Property Selection As RowViewReadOnlyCollection
      Get
        ' Each call builds a new read-only wrapper over the stored collection, so callers cannot
        ' add or remove through it.
        Return New RowViewReadOnlyCollection(_selection)
      End Get
    End Property

    ''' <summary>
    ''' Ci existuju pridane zaznamy.
    ''' </summary>
    Public ReadOnly Property HasAdded As Boolean
      Get
        Return _added.Count > 0
      End Get
    End Property

    ''' <summary>
    ''' Pridane zaznamy.
    ''' </summary>
    Public ReadOnly Property Added As RowViewReadOnlyCollection
      Get
        Return New RowViewReadOnlyCollection(_added)
      End Get
    End Property

    ''' <summary>
    ''' Ci existuju odobrate zaznamy, ktore neboli vypustene kvoli vyfiltrovaniu (to je RemovedFilteredOut).
    ''' </summary>
    Public ReadOnly Property HasRemoved As Boolean
      Get
        Return _removed.Count > 0
      End Get
    End Property

    ''' <summary>
    ''' Odobrate zaznamy, ktore neboli vypustene kvoli vyfiltrovaniu (to je RemovedFilteredOut).
    ''' </summary>
    Public ReadOnly Property Removed As RowViewReadOnlyCollection
      Get
        Return New RowViewReadOnlyCollection(_removed)
      End Get
    End Property

    ''' <summary>
    ''' Ci existuju zaznamy, ktore boli odobrete kvoli vyfiltrovaniu.
    ''' </summary>
    Public ReadOnly Property HasRemovedFilteredOut As Boolean
      Get
        Return _removedFilteredOut.Count > 0
      End Get
    End Property

    ''' <summary>
    ''' Zaznamy, ktore boli odobrete kvoli vyfiltrovaniu.
    ''' </summary>
    Public ReadOnly Property RemovedFilteredOut As RowViewReadOnlyCollection
      Get
        Return New RowViewReadOnlyCollection(_removedFilteredOut)
      End Get
    End Property

    ''' <summary>
    ''' Zaznamy, ktore boli z listingu odstranene kvoli tomu, ze boli vymazane z DataModelCube.
    ''' </summary>
    Public ReadOnly Property RemovedDisposed As RowViewReadOnlyCollection
      Get
        Return New RowViewReadOnlyCollection(_removedDisposed)
      End Get
    End Property

  End Class

End Namespace
