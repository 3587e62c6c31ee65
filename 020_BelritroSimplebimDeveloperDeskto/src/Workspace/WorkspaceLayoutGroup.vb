' Models one node in a tree of workspace panels: a group whose children are shown side by side or
' as tabs, and which may themselves be groups or palette panels. Two recursive walks run through
' this tree. Enqueuing canvas panels hands the call to each child's own override. ContainsCanvas
' searches depth-first for the first palette flagged as canvas. A debugger display shows the group
' kind and its child count.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.ComponentModel
Imports System.Linq
Imports System.Diagnostics

Namespace Workspace

    ''' <summary>
    ''' A group of panels, which are arranged either horizontally or vertically. Each panel can contain further <see cref="WorkspaceLayoutGroup"/> panel groups or <see cref="WorkspacePalettePanel"/> palette panel instances.
    ''' </summary>
    <DebuggerDisplay("{DebuggerDisplayValue}")>
    Public Class WorkspaceLayoutGroup
        Inherits WorkspacePanelBase

        ''' <summary>
        ''' Exposed directly through Panels, so callers can add or remove children and the recursive
        ''' walks see those changes immediately.
        ''' </summary>
        Private _panels As List(Of WorkspacePanelBase)
        Private _isTabbed As Boolean

        Public ReadOnly Property Panels As List(Of WorkspacePanelBase)
            Get
                Return _panels
            End Get
        End Property

        ''' <summary>
        ''' Items are appended in child order, and each child decides what it contributes; floating
        ''' panels, for example, add nothing.
        ''' </summary>
        Friend Overrides Sub EnqueueCanvasPanelsOfSameWorkspace(actualCanvasPanel As WorkspacePalettePanel, items As List(Of WorkspacePalettePanel))
            For Each childPanel As WorkspacePanelBase In _panels
                childPanel.EnqueueCanvasPanelsOfSameWorkspace(actualCanvasPanel, items)
            Next
        End Sub

        ''' <summary>
        ''' Depth-first in child order, so the first canvas found wins. outCanvasPanel is written
        ''' only on success. For example, with children [non-canvas palette, group holding canvas
        ''' C], the palette is skipped, the nested group is searched, and the method returns True
        ''' with C.
        ''' </summary>
        Friend Function ContainsCanvas(ByRef outCanvasPanel As WorkspacePalettePanel) As Boolean

            ' look for the canvas in all its child panels
            For Each child As WorkspacePanelBase In _panels

                ' Children that are neither palettes nor groups fall through both branches and are
                ' ignored.
                If TypeOf child Is WorkspacePalettePanel Then

                    ' this is a palette - check if it is canvas
                    Dim childCanvasPanel As WorkspacePalettePanel = DirectCast(child, WorkspacePalettePanel)

                    If childCanvasPanel.IsCanvas Then
                        outCanvasPanel = childCanvasPanel
                        Return True
                    End If

                ElseIf TypeOf child Is WorkspaceLayoutGroup Then
                    Dim layoutGroup As WorkspaceLayoutGroup = DirectCast(child, WorkspaceLayoutGroup)
                    ' The same ByRef variable is passed down, so a nested match fills the caller's
                    ' out value directly.
                    If layoutGroup.ContainsCanvas(outCanvasPanel) Then
                        Return True
                    End If
                End If
            Next

            ' not contained
            Return False
        End Function

        Public Property IsTabbed As Boolean
            Get
                Return _isTabbed
            End Get
            Set(value As Boolean)
                _isTabbed = value
            End Set
        End Property

#Region "Debug"

        <EditorBrowsable(EditorBrowsableState.Never)>
        Public ReadOnly Property DebuggerDisplayValue As String
            Get
                ' Catching here keeps the debugger display from failing. For example, if Panels is
                ' Nothing, Count throws and the exception message is shown instead.
                Try
                    If IsTabbed Then
                        Return String.Format("Tabbed Layout Group ({0} panels)", Panels.Count)
                    Else
                        Return String.Format("Layout Group ({0} panels)", Panels.Count)
                    End If
                Catch ex As Exception
                    Return ex.Message
                End Try
            End Get
        End Property

#End Region

    End Class

End Namespace
