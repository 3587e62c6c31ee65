' Classification and hover-query actions for the 3D palette. ClassifyHighlightedRows and PickRows
' look up two classifications by key and change the classifications of highlighted or selected
' rows between BeginUpdate and EndUpdate on the model view. PickRows routes its changes through
' CommandHistory, grouped as one unit. ShowQueryToolTip gets a solver from GetPickSolver, chooses
' the detail level from the Shift and Ctrl keys, builds the content and shows it through the tool
' tip manager; HideQueryToolTip removes it. The chosen style is kept in m_QueryPickStyleGeometry
' and the last shown text in m_QueryPickStyle_P.
Imports System.ComponentModel.Design
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Commands
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Desktop.Interactive
Imports Belritro.Simplebim.Developer.Desktop.Linking
Imports Belritro.Simplebim.Developer.Desktop.Ribbon
Imports Belritro.Simplebim.Developer.Desktop.View3D
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolTip
Imports Belritro.Simplebim.Developer.Core.Math

' Members of Palette3DBase.QueryPickFields from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase

        ''' <summary>
        '''     Adds a classification to the highlighted rows that are not yet classified.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub ClassifyHighlightedRows()

            Dim classificationAdd As ClassificationBase = Nothing
            Dim classificationExclude As ClassificationBase = Nothing
            Dim rowViewCollection As RowViewCollection

            ' The classifications are refreshed before the lookups, so the lookups see the current
            ' set.
            Me.DataCube.Classifications.Refresh()
            classificationAdd = CType(FindClassification("<classification key A>", Me.DataCube.Classifications), ClassificationBase)
            classificationExclude = CType(FindClassification("<classification key B>", Me.DataCube.Classifications), ClassificationBase)

            Me.ModelView.BeginUpdate(True)
            ' LockMouseDown stays true until after EndUpdate, covering the whole classification
            ' pass.
            LockMouseDown = True

            rowViewCollection = New RowViewCollection
            For Each rowView As RowView In CType(Me.ModelView.HighlightedRows, RowViewCollection)
                ' Rows already classified under the exclusion classification are skipped.
                If Not rowView.DataModel.ClassificationIndex.IsClassified(classificationExclude, True, rowView) Then
                    rowViewCollection.Add(rowView)
                End If
            Next

            ' Classify is called only when at least one row remains, so a selection that is
            ' entirely excluded changes nothing.
            If rowViewCollection.Count > 0 Then
                Me.ModelView.Classify(classificationAdd, rowViewCollection)
            End If

            Me.ModelView.EndUpdate(False)
            LockMouseDown = False

        End Sub

        ''' <summary>
        '''     Moves the selected rows from their current classifications to the target classification.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub PickRows()

            Dim classificationSource As ClassificationBase = Nothing
            Dim classificationTarget As ClassificationBase = Nothing
            Dim classificationRowViewPairs As Dictionary(Of ClassificationBase, RowViewCollection)
            Dim hasRows As Boolean
            Dim rowViews As RowViewCollection

            ' Target and source are looked up by key; unlike ClassifyHighlightedRows, no Refresh
            ' runs first.
            classificationTarget = CType(FindClassification("<classification key A>", Me.DataCube.Classifications), ClassificationBase)
            classificationSource = CType(FindClassification("<classification key B>", Me.DataCube.Classifications), ClassificationBase)

            classificationRowViewPairs = New Dictionary(Of ClassificationBase, RowViewCollection)
            Me.ModelView.BeginUpdate(True)

            For Each rowView As RowView In CType(Me.ModelView.SelectedRows, RowViewCollection)

                ' For each selected row under the source, every classification GetClassifications
                ' returns, except the target, collects that row. Example: a row in C1 and in the
                ' target T is stored under C1 only; the commands then give it T and take away C1.
                If rowView.DataModel.ClassificationIndex.IsClassified(classificationSource, True, rowView) Then

                    Dim classifications = CType(rowView.DataModel.ClassificationIndex.GetClassifications(rowView, classificationSource), ClassificationReadOnlyCollection)

                    For Each classification As ClassificationBase In classifications

                        If classification.Equals(classificationTarget) Then
                            Continue For
                        End If

                        If Not classificationRowViewPairs.ContainsKey(classification) Then
                            rowViews = New RowViewCollection
                            rowViews.Add(rowView)
                            classificationRowViewPairs.Add(classification, rowViews)
                        Else
                            classificationRowViewPairs(classification).Add(rowView)
                        End If

                    Next

                End If

            Next

            ' True when any collected collection holds rows. An empty map leaves it False, and no
            ' command group is opened.
            hasRows = False
            For Each pair As KeyValuePair(Of ClassificationBase, RowViewCollection) In classificationRowViewPairs
                If pair.Value.Count > 0 Then
                    hasRows = True
                    Exit For
                End If
            Next

            If hasRows Then

                ' For each classification, adding the target runs before removing that
                ' classification, and every pair runs inside one command group.
                CommandHistory.Current.BeginGroup()

                For Each pair As KeyValuePair(Of ClassificationBase, RowViewCollection) In classificationRowViewPairs

                    Dim addCommand = New AddRowViewClassification(pair.Value, classificationTarget)
                    CommandHistory.Current.Execute(Me.ModelView, addCommand)

                    Dim removeCommand = New RemoveRowViewClassification(pair.Value, pair.Key)
                    CommandHistory.Current.Execute(Me.ModelView, removeCommand)

                Next

                CommandHistory.Current.EndGroup()

            End If

            ' EndUpdate runs whether or not any command was executed.
            Me.ModelView.EndUpdate(False)
        End Sub

        ''' <summary>
        '''     Hides the query tool tip.
        ''' </summary>
        ''' <param name="refresh"></param>
        ''' <remarks></remarks>
        Private Sub HideQueryToolTip(ByVal refresh As Boolean)
            ' Returning early when nothing is shown means Invalidate runs only after a visible
            ' tooltip has actually been hidden.
            If Not Me.ToolTipManager.IsToolTipVisible(Me) Then
                Return
            End If

            Me.ToolTipManager.HideToolTip()

            If refresh Then Me.Invalidate()
        End Sub

        ''' <summary>
        '''     Displays the pick result for the row that the cursor hovers.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub ShowQueryToolTip(ByVal rowView As RowView, ByVal isHit As Boolean, ByVal rowViews As RowViewCollection)

            Dim picker As QueryPickHelper.ModelViewPicker
            Dim toolTipContent As QueryToolTip.ToolTipContent
            Dim pickData As PickData
            Dim isDefaultSolver As Boolean
            Dim pickSolver As IPickSolver

            isDefaultSolver = False

            ' While a body is being dragged, or when query tooltips are turned off, the tooltip is
            ' hidden and the control invalidated.
            If IsDraggingBody OrElse Not ConfigurationObject.ShowQueryToolTips Then
                HideQueryToolTip(True)
                Return
            End If

            pickSolver = GetPickSolver()
            ' With no solver there is no content, so the tooltip is hidden as below.
            If pickSolver Is Nothing Then
                HideQueryToolTip(False)
                Return
            End If
            ' The name comparison decides, for hits, between PickDirect and PickWithRowViews.
            If GetPickSolver().Name = "<pick solver name>" Then
                isDefaultSolver = True
            End If

            ' Solvers of type PickSolver go through ModelViewPicker. Any other solver builds its
            ' PickData directly with GetPickData.
            If TypeOf pickSolver Is PickSolver Then

                picker = New QueryPickHelper.ModelViewPicker(CType(Me.ActiveModelView, ModelView))

                ' Shift+Ctrl is tested before Shift alone, so it maps to Full with both flags
                ' True. Shift alone gives Extended with the first flag True. Any other state,
                ' including Ctrl alone, gives Normal with both flags False.
                If My.Computer.Keyboard.ShiftKeyDown AndAlso My.Computer.Keyboard.CtrlKeyDown Then
                    m_QueryPickStyleGeometry = PickDataStyle.Full
                    ' On a hit, the default solver uses PickDirect and any other solver uses
                    ' PickWithRowViews with rowViews. Without a hit, PickWithSolver works on the
                    ' row alone.
                    If isHit Then
                        If isDefaultSolver Then
                            toolTipContent = CType(picker.PickDirect(rowView, True, True), QueryToolTip.ToolTipContent)
                        Else
                            toolTipContent = PickWithRowViews(rowView, rowViews, True, True, GetPickSolver())
                        End If
                    Else
                        toolTipContent = CType(picker.PickWithSolver(rowView, True, True, GetPickSolver()), QueryToolTip.ToolTipContent)
                    End If
                ElseIf My.Computer.Keyboard.ShiftKeyDown Then
                    m_QueryPickStyleGeometry = PickDataStyle.Extended
                    If isHit Then
                        If isDefaultSolver Then
                            toolTipContent = CType(picker.PickDirect(rowView, True, False), QueryToolTip.ToolTipContent)
                        Else
                            toolTipContent = PickWithRowViews(rowView, rowViews, True, False, GetPickSolver())
                        End If
                    Else
                        toolTipContent = CType(picker.PickWithSolver(rowView, True, False, GetPickSolver()), QueryToolTip.ToolTipContent)
                    End If
                Else
                    m_QueryPickStyleGeometry = PickDataStyle.Normal
                    If isHit Then
                        If isDefaultSolver Then
                            toolTipContent = CType(picker.PickDirect(rowView, False, False), QueryToolTip.ToolTipContent)
                        Else
                            toolTipContent = PickWithRowViews(rowView, rowViews, False, False, GetPickSolver())
                        End If
                    Else
                        toolTipContent = CType(picker.PickWithSolver(rowView, False, False, GetPickSolver()), QueryToolTip.ToolTipContent)
                    End If
                End If

            Else

                ' Same key mapping as above, but here the style itself is passed to GetPickData.
                If My.Computer.Keyboard.ShiftKeyDown AndAlso My.Computer.Keyboard.CtrlKeyDown Then
                    m_QueryPickStyleGeometry = PickDataStyle.Full
                ElseIf My.Computer.Keyboard.ShiftKeyDown Then
                    m_QueryPickStyleGeometry = PickDataStyle.Extended
                Else
                    m_QueryPickStyleGeometry = PickDataStyle.Normal
                End If

                pickData = CType(pickSolver.GetPickData(rowView, rowViews, m_QueryPickStyleGeometry), PickData)
                toolTipContent = New QueryToolTip.ToolTipContent(pickData)

            End If

            ' Missing content hides the tooltip without invalidating the control.
            If toolTipContent Is Nothing Then
                HideQueryToolTip(False)
                Return
            End If

            m_ToolTipInfoGeometry.ToolTipTextStyle = ToolTipTextStyle.Formatted
            m_ToolTipInfoGeometry.ToolTipTitle = toolTipContent.Title
            ' The text uses the tooltip manager's font family at 10 points regular and is laid out
            ' to the control's client width.
            m_ToolTipInfoGeometry.ToolTipTextFormatted = toolTipContent.GetFormattedText(ToolTipFormatting.DefaultStyle, New Font(Me.ToolTipManager.Appearance.FontData.Name, 10.0F, FontStyle.Regular), Me.ClientSize.Width)
            Me.ToolTipManager.SetUltraToolTip(Me, m_ToolTipInfoGeometry)
            Me.ToolTipManager.ShowToolTip(Me)

            ' The plain text of the content just shown is stored.
            m_QueryPickStyle_P = toolTipContent.Text

        End Sub

        ''' <summary>
        '''     Gets the pick solver of the active tool, or the only pick solver of the model view.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function GetPickSolver() As IPickSolver
            ' The active tool's solver takes precedence even when it is Nothing. Without a tool, a
            ' model view with zero or several solvers yields Nothing; for example, two solvers
            ' give Nothing, and ShowQueryToolTip then hides the tooltip.
            Dim pickSolver As IPickSolver = Nothing

            If Me.Viewer.ActiveTool IsNot Nothing Then
                pickSolver = CType(Me.Viewer.ActiveTool.PickSolver, IPickSolver)
            ElseIf Me.ModelView.PickSolvers.Count = 1 Then
                pickSolver = CType(Me.ModelView.PickSolvers.First(), IPickSolver)
            Else
                pickSolver = Nothing
            End If

            Return pickSolver
        End Function

End Class
End Namespace
