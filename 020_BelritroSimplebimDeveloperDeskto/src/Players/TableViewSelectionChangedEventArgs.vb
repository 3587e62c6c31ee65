Option Explicit On
Option Strict On

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView

Namespace Players

   ''' <summary>
   ''' Event arguments passed to this event. The event occurs when the selection of TableViews changes.
   ''' </summary>
   Public Class TableViewSelectionChangedEventArgs
      Inherits EventArgs

      'Fields
      '-----------------------------------------------------------------------

      ''' <summary>
      ''' The new selection.
      ''' </summary>
      Private ReadOnly _selection As TableViewCollection

      ''' <summary>
      ''' The TableViews that got added to the selection.
      ''' </summary>
      Private ReadOnly _added As TableViewCollection

      ''' <summary>
      ''' The TableViews that got removed from the selection.
      ''' </summary>
      Private ReadOnly _removed As TableViewCollection

      ''' <summary>
      ''' True if the change was caused by a call to <see cref="DeveloperTablePlayer.Reset"/> otherwise false.
      ''' </summary>
      Private ReadOnly _reset As Boolean

      'Constructors
      '-----------------------------------------------------------------------

      ''' <summary>
      ''' Creates new EventArgs of a selection that is modified.
      ''' </summary>
      Friend Sub New(selection As TableViewCollection, added As TableViewCollection, removed As TableViewCollection)
         ' The collections are not checked for Nothing; ChangeType reads Count on them, so a
         ' Nothing argument makes ChangeType throw.
         _selection = selection
         _removed = removed
         _added = added
         _reset = False
      End Sub

      ''' <summary>
      ''' Creates new EventArgs of selection that is reset.
      ''' </summary>
      Friend Sub New()
         ' Empty collections rather than Nothing, so the properties and ChangeType work on a reset
         ' too.
         _selection = New TableViewCollection()
         _removed = New TableViewCollection()
         _added = New TableViewCollection()
         _reset = True
      End Sub

      'Properties
      '-----------------------------------------------------------------------

      ''' <summary>
      ''' Gets the type of change that occured.
      ''' </summary>
      Public ReadOnly Property ChangeType() As SelectionChangeType
         Get
            ' Order matters: a reset also has an empty selection and would otherwise report Clear.
            ' Clear comes before the add and remove checks, so removing A from the selection {A}
            ' gives an empty selection with Removed {A} and reports Clear, not Remove.
            If Me._reset Then
               Return SelectionChangeType.Reset
            ElseIf Me._selection.Count = 0 Then
               Return SelectionChangeType.Clear
            ElseIf Me._added.Count > 0 And Me._removed.Count > 0 Then
               ' Both lists have items, e.g. A was swapped for B: Added {B}, Removed {A}.
               Return SelectionChangeType.AddRemove
            ElseIf Me._added.Count > 0 Then
               Return SelectionChangeType.Add
            ElseIf Me._removed.Count > 0 Then
               Return SelectionChangeType.Remove
            End If
            ' The selection is not empty and nothing was added or removed.
            Return SelectionChangeType.None
         End Get
      End Property

      ''' <summary>
      ''' Gets all TableViews that are currently selected.
      ''' </summary>
      Public ReadOnly Property Selection() As TableViewReadOnlyCollection
         Get
            ' Each get builds a new wrapper, so compare contents, not references.
            Return New TableViewReadOnlyCollection(Me._selection.ToList())
         End Get
      End Property


      ''' <summary>
      ''' Gets all TableViews that are were added in this change.
      ''' </summary>
      Public ReadOnly Property Added() As TableViewReadOnlyCollection
         Get
            Return New TableViewReadOnlyCollection(Me._added.ToList())
         End Get
      End Property

      ''' <summary>
      ''' Gets all TableViews that are were removed in this change.
      ''' </summary>
      Public ReadOnly Property Removed() As TableViewReadOnlyCollection
         Get
            Return New TableViewReadOnlyCollection(Me._removed.ToList())
         End Get
      End Property

   End Class

End Namespace
