' Holds one workspace layout bound to a module: the module's GUID and name, an optional layout
' name, a list of areas (one of which may be the canvas area), and a list of floating panels.
' AddArea stores each area and remembers the most recent one flagged as canvas. CanvasPanels and
' AreaPanels walk the areas' panels through EnqueueCanvasPanelsOfSameWorkspace to build flat
' lists. ReIndex numbers every panel in one running sequence: canvas panels, then other area
' panels, then floating panels. Areas and floating panels must be added before ReIndex for them to
' receive indexes.
Option Explicit On
Option Strict On

Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Reflection
Imports Belritro.Simplebim.Developer.Core

Namespace Workspace

    ''' <summary>
    ''' Represents a single workspace.
    ''' </summary>
    <DebuggerDisplay("{DebuggerDisplayValue}")>
    Public Class FreeWorkspaceLayout  : Inherits WorkspaceLayoutBase

#Region " Properties "

        Private mModuleGuid _
        As Guid

        ''' <summary>
        ''' Gets GUID of the bound module.
        ''' </summary>
        Public ReadOnly Property ModuleGuid _
        As Guid

            Get
                Return mModuleGuid
            End Get
        End Property

        Private mModuleName _
        As String

        ''' <summary>
        ''' Gets name of the bound module. 
        ''' </summary>
        Public ReadOnly Property ModuleName _
        As String

            Get
                Return mModuleName
            End Get
        End Property

        Private mLayoutName _
        As String

        Public ReadOnly Property HasLayoutName _
        As Boolean

            Get
                ' False for Nothing, an empty string or whitespace only; the LayoutName setter
                ' stores whatever it is given without trimming.
                Return Not String.IsNullOrWhiteSpace(mLayoutName)
            End Get
        End Property

        Public Property LayoutName _
        As String

            Get
                Return mLayoutName
            End Get

            Set ( value _
                As String )

                mLayoutName = value
            End Set
        End Property

#End Region


#Region " Child collections "

        ''' <summary>
        ''' Both lists are created here, so Areas and FloatingPanels are never Nothing; moduleName
        ''' is kept as given and may be Nothing.
        ''' </summary>
        Public Sub New(moduleGuid As Guid, moduleName As String)
            mModuleGuid = moduleGuid
            mModuleName = moduleName
            mAreas = New List(Of FreeWorkspaceArea)
            mFloatingPanels = New List(Of WorkspaceFloatingPanel)
        End Sub

        Private mAreas As List (Of FreeWorkspaceArea)
        Private mFloatingPanels As List (Of WorkspaceFloatingPanel)
        Private mCanvasArea As FreeWorkspaceArea

        ''' <summary>
        ''' index_ starts at 0, the Integer default. Example: one canvas panel, two area panels and
        ''' one floating panel get 0, then 1 and 2, then 3. Panels added later keep no index until
        ''' ReIndex runs again.
        ''' </summary>
        Public Overrides Sub ReIndex()

            Dim index_ As Integer

            For Each panel_ In CanvasPanels
                panel_.SetIndex(index_)
                index_ += 1
            Next

            For Each panel_ In AreaPanels
                panel_.SetIndex(index_)
                index_ += 1
            Next

            For Each panel_ In FloatingPanels
                panel_.SetIndex(index_)
                index_ += 1
            Next

        End Sub

#Region " Areas "

        ''' <summary>
        ''' A Nothing item is ignored silently. Passing False for isIstacked leaves the area's
        ''' existing LayoutDirection unchanged.
        ''' </summary>
        Public Sub AddArea _
        ( item As FreeWorkspaceArea,
          isCanvasArea As Boolean,
          isIstacked As Boolean )

            If item Is Nothing Then
                Return
            End If

            mAreas.Add (item)

            item.IsCanvasArea = isCanvasArea

            If isIstacked Then
                item.LayoutDirection = WorkspaceLayoutDirection.Stacked
            End If

            ' A later canvas area replaces an earlier one as mCanvasArea, but the earlier area
            ' keeps IsCanvasArea = True. AreaPanels therefore still skips it, and its panels
            ' appear in neither list.
            If isCanvasArea Then
                mCanvasArea = item
            End If

        End Sub

        Public ReadOnly Property Areas _
        As ReadOnlyCollection (Of FreeWorkspaceArea)

            Get
                ' This is a read-only wrapper over the live list, so it shows areas added after it
                ' was obtained.
                Return mAreas.AsReadOnly ()
            End Get
        End Property

#End Region

#Region " Panels "

        Public ReadOnly Property CanvasPanels _
        As ReadOnlyCollection (Of WorkspacePalettePanel)

            Get

                ' Each read builds a new list. The canvas panel, when found, comes first. Then
                ' every panel of the canvas area appends its panels, given that canvas panel
                ' (possibly Nothing) as a reference. With no canvas area the list is empty.
                Dim canvasPanel_ As WorkspacePalettePanel = Nothing
                Dim result _
                    = New List (Of WorkspacePalettePanel)

                If GetCanvasPanel (canvasPanel_) Then
                    result.Add (canvasPanel_)
                End If

                If mCanvasArea IsNot Nothing Then
                    For Each panel In mCanvasArea.Panels
                        panel.EnqueueCanvasPanelsOfSameWorkspace (canvasPanel_, result)
                    Next
                End If

                Return result.AsReadOnly()

            End Get
        End Property

        ''' <summary>
        ''' Scans the canvas area's panels in order, and the first match wins. A palette panel with
        ''' IsCanvas returns itself. A group is asked through ContainsCanvas, which receives the
        ''' ByRef argument. Returns False when there is no canvas area or no match, and CanvasPanels
        ''' then adds no leading panel.
        ''' </summary>
        Private Function GetCanvasPanel (ByRef canvasPanel As WorkspacePalettePanel) As Boolean

            If mCanvasArea IsNot Nothing Then
                For Each panel_ In mCanvasArea.Panels

                    If TypeOf panel_ Is WorkspacePalettePanel Then

                        If DirectCast (panel_, WorkspacePalettePanel).IsCanvas Then
                            canvasPanel = DirectCast (panel_, WorkspacePalettePanel)
                            Return True
                        End If

                    ElseIf TypeOf panel_ Is WorkspaceLayoutGroup Then

                        Dim group_ = DirectCast (panel_, WorkspaceLayoutGroup)
                        If group_.ContainsCanvas(canvasPanel) Then
                            Return True
                        End If

                    End If

                Next
            End If

            Return False

        End Function

        Public ReadOnly Property FloatingPanels _
        As List (Of WorkspaceFloatingPanel)

            Get
                ' Unlike Areas, this returns the mutable list itself, so callers add floating
                ' panels through it.
                Return mFloatingPanels
            End Get
        End Property


        Public Overrides ReadOnly Property AreaPanels _
        As ReadOnlyCollection(Of WorkspacePalettePanel)

            Get

                Dim result _
                    = New List (Of WorkspacePalettePanel)

                ' Every area flagged as canvas is skipped. The others pass Nothing as the canvas
                ' reference, so their panels are collected without a canvas panel to compare
                ' against.
                For Each axis_ In Areas

                    If axis_.IsCanvasArea Then
                        Continue For
                    End If

                    For Each panel_ In axis_.Panels
                        panel_. EnqueueCanvasPanelsOfSameWorkspace (Nothing, result)
                    Next

                Next

                Return result.AsReadOnly()

            End Get
        End Property

#End Region

#End Region

#Region " Property routines and procedures "

        <EditorBrowsable (EditorBrowsableState.Never)>
        Public ReadOnly Property DebuggerDisplayValue _
        As String

            Get

                ' If formatting fails, the exception message is returned instead of throwing, so
                ' the debugger display shows the error text.
                Try

                    Return String.Format(
                        My.Resources.FreeWorkspaceLayout_ToStringFormat,
                        ModuleName,
                        LayoutName)

                Catch ex As Exception

                    Return ex.Message

                End Try

            End Get
        End Property

#End Region

    End Class

End Namespace
