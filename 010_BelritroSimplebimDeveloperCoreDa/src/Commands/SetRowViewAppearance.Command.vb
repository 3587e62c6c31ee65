' Sets or clears the 3D appearance override on a set of row views as an undoable command. The
' constructor chosen fixes which parts of the appearance are applied: colour, transparency, both,
' or none, where rows alone mean clearing the override. Execute finds or creates a matching
' Appearance3D in the cube and applies it, or removes the overrides, through the model view. While
' doing so it records each affected row's previous state as further SetRowViewAppearance commands
' in a ModelViewCommandGroup, which Undo returns. Undo therefore restores appearances by their
' colour and transparency values rather than by the original appearance object.
Imports System.Runtime.InteropServices
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace Commands

 Public Class SetRowViewAppearance
  Inherits ModelViewCommandBase

  ' Member variables

  Private mTable As TableView = Nothing
  Private mRows As RowViewCollection

  Private mColor As System.Drawing.Color
  Private mTransparency As Transparency
  ''' <summary>
  ''' These flags record which appearance parts a constructor received; when both are False, Execute
  ''' removes overrides instead of setting one.
  ''' </summary>
  Private mHasColor As Boolean
  Private mHasTransparency As Boolean

  ''' <summary>
  ''' Built by Execute and returned by Undo; it stays Nothing until Execute runs.
  ''' </summary>
  Private mBundledCommand As ModelViewCommandGroup

  ' Interface

  Public Sub New(ByVal rows As IEnumerable(Of RowView))

   MyBase.New

   Me.mRows = New RowViewCollection(rows)

   mColor = Nothing

   ' With rows alone, neither part is set, so Execute takes the clearing branch.
   mHasColor = False
   mHasTransparency = False

  End Sub

  Public Sub New(ByVal rows As IEnumerable(Of RowView),
                 ByVal color As System.Drawing.Color,
                 ByVal transparency As Transparency)

   MyBase.New

   Me.mRows = New RowViewCollection(rows)

   mColor = color
   mTransparency = transparency

   mHasColor = True
   mHasTransparency = True

  End Sub

  Public Sub New(ByVal rows As IEnumerable(Of RowView),
                 ByVal color As System.Drawing.Color)

   MyBase.New

   Me.mRows = New RowViewCollection(rows)

   mColor = color

   mHasColor = True
   mHasTransparency = False

  End Sub

  Public Sub New(ByVal rows As IEnumerable(Of RowView),
                 ByVal transparency As Transparency)

   MyBase.New

   Me.mRows = New RowViewCollection(rows)

   mTransparency = transparency

   mHasColor = False
   mHasTransparency = True

  End Sub

  Public Overrides ReadOnly Property ModelView As ModelView
   Get
    ' With no table, the model view comes from the first row's table, so the rows are expected to
    ' share one model view. An empty row set yields Nothing, and Execute then returns False.
    If Me.Table Is Nothing And
      Me.Rows IsNot Nothing AndAlso Me.Rows.Count > 0 Then Return Me.Rows.First.Table.ModelView
    If Me.Table IsNot Nothing Then Return Me.Table.ModelView
    Return Nothing
   End Get
  End Property

  Public ReadOnly Property Table As TableView
   Get
    Return mTable
   End Get
  End Property

  Public ReadOnly Property AllRows As Boolean
   Get
    Return Me.Table IsNot Nothing
   End Get
  End Property

  Public ReadOnly Property Rows As RowViewCollection
   Get
    Return mRows
   End Get
  End Property

  Public ReadOnly Property Color As System.Drawing.Color
   Get
    Return mColor
   End Get
  End Property

  Public ReadOnly Property Transparency As Transparency
   Get
    Return mTransparency
   End Get
  End Property

  Public ReadOnly Property HasAppearance As Boolean
   Get
    Return Me.HasColor Or Me.HasTransparency
   End Get
  End Property

  Public ReadOnly Property HasColor As Boolean
   Get
    Return mHasColor
   End Get
  End Property

  Public ReadOnly Property HasTransparency As Boolean
   Get
    Return mHasTransparency
   End Get
  End Property

  Public Overrides ReadOnly Property IsUndoable As Boolean
   Get
    Return True
   End Get
  End Property

  Public Overrides ReadOnly Property Undo As CommandBase
   Get
    Return mBundledCommand
   End Get
  End Property

#Region "Protected interface"

  Friend Function Execute() As Boolean

   Dim scope As RowViewCollection = Nothing

   ' Without a model view there is nowhere to look up or apply appearances, so nothing changes and
   ' no undo group is built.
   If Me.ModelView Is Nothing Then Return False

   ' A fresh group replaces any earlier undo each time Execute runs.
   Me.mBundledCommand = New ModelViewCommandGroup(Me)

   Dim cmd As SetRowViewAppearance

   Dim done As Boolean

   ' Rows that had no override before; undo clears them again.
   Dim cleared As New RowViewCollection

   ' Rows grouped by their previous override, so that undo restores each group with one command.
   Dim scopes As New Generic.Dictionary(Of Appearance3D, RowViewCollection)

   Dim targetRows As IEnumerable(Of RowView)

   If Me.AllRows Then
    targetRows = Me.Table.InScopeRows
   Else
    targetRows = Me.Rows
   End If

   Dim appearance As Appearance3D = Nothing

   If Me.HasAppearance Then

    ' Looking up an existing appearance with exactly the requested parts lets repeated commands
    ' reuse it instead of adding duplicates.
    If Me.HasColor And Me.HasTransparency Then

     Me.ModelView.Cube.Appearances3D.TryGetItem(Me.Color,
                                                Me.Transparency,
                                                appearance)

    ElseIf Me.HasColor Then

     Me.ModelView.Cube.Appearances3D.TryGetItem(Me.Color,
                                                appearance)

    Else

     Me.ModelView.Cube.Appearances3D.TryGetItem(Me.Transparency,
                                                appearance)

    End If

    If appearance Is Nothing Then

     ' A new GUID gives the added appearance a unique name.
     Dim name As String = System.Guid.NewGuid.ToString

     If Me.HasColor And Me.HasTransparency Then

      appearance = Me.ModelView.Cube.Appearances3D.Add(name,
                                                       Me.Color,
                                                       Me.Transparency)

     ElseIf Me.HasColor Then

      appearance = Me.ModelView.Cube.Appearances3D.Add(name,
                                                       Me.Color)

     Else

      appearance = Me.ModelView.Cube.Appearances3D.Add(name,
                                                       Me.Transparency)

     End If

    End If

    For Each row In targetRows

     If row.HasAppearance3DOverride Then

      ' Rows already carrying the target appearance are not recorded, since reapplying it leaves
      ' them unchanged. Example: with a red target, row A has no override and goes to cleared, row
      ' B has blue and goes to the blue group, and row C already has red and is skipped.
      If row.Appearance3DOverride.Key <> appearance.Key Then

       If Not scopes.TryGetValue(row.Appearance3DOverride,
                                 scope) Then

        scope = New RowViewCollection
        scopes.Add(row.Appearance3DOverride,
                   scope)

       End If

       scope.Add(row)
       done = True

      End If

     Else

      cleared.Add(row)
      done = True

     End If

    Next

    ' Every target row is set, including those already matching, but only if at least one row
    ' actually changes.
    If done Then

     Me.ModelView.SetRowViewsAppearance3DOverride(appearance,
                                                  targetRows)

    End If

   Else

    For Each row In targetRows

     ' Rows without an override are untouched by removal and need no undo entry.
     If row.HasAppearance3DOverride Then

      If Not scopes.TryGetValue(row.Appearance3DOverride,
                                scope) Then

       scope = New RowViewCollection
       scopes.Add(row.Appearance3DOverride,
                  scope)

      End If

      scope.Add(row)
      done = True

     End If

    Next

    If done Then

     Me.ModelView.RemoveRowViewsAppearance3DOverride(targetRows)

    End If

   End If

   ' Undo entries are built only when something changed; otherwise the group stays empty.
   If done Then

    If cleared.Count > 0 Then

     cmd = New SetRowViewAppearance(cleared)

     Me.mBundledCommand.Commands.Add(cmd)

    End If

    For Each itm In scopes

     ' Each previous appearance is rebuilt from the parts it defines, so on undo the matching
     ' constructor looks it up again by value. For the blue group above, this yields a command
     ' setting blue on row B.
     If itm.Key.DefinesColor And itm.Key.DefinesTransparency Then

      cmd = New SetRowViewAppearance(itm.Value,
                                     itm.Key.Color,
                                     itm.Key.Transparency)

     ElseIf itm.Key.DefinesColor Then

      cmd = New SetRowViewAppearance(itm.Value,
                                     itm.Key.Color)

     Else

      cmd = New SetRowViewAppearance(itm.Value,
                                     itm.Key.Transparency)

     End If

     Me.mBundledCommand.Commands.Add(cmd)

    Next

   End If

   ' False means nothing changed, either because there was no model view or because every row was
   ' already in the requested state.
   Return done

  End Function

#End Region

 End Class

End Namespace
