' Represents a palette panel that floats outside the docked layout, with its top, left, width and
' height exposed read-only. It opts out of the canvas walk that layout groups run over their
' children, so floating panels never contribute canvas panels.
Option Explicit On
Option Strict On
Option Infer Off

Namespace Workspace

    Public Class WorkspaceFloatingPanel
        Inherits WorkspacePalettePanelBase

        Private _top As Integer
        Private _left As Integer
        Private _width As Integer
        Private _height As Integer

        ''' <summary>
        ''' Adds nothing to items, so a recursive enqueue that reaches a floating panel returns
        ''' without touching the list.
        ''' </summary>
        Friend Overrides Sub EnqueueCanvasPanelsOfSameWorkspace(actualCanvasPanel As WorkspacePalettePanel, items As List(Of WorkspacePalettePanel))
            ' ignore other floating panels
        End Sub

        Public ReadOnly Property Top As Integer
            Get
                Return _top
            End Get
        End Property

        Public ReadOnly Property Left As Integer
            Get
                Return _left
            End Get
        End Property

        Public ReadOnly Property Width As Integer
            Get
                Return _width
            End Get
        End Property

        Public ReadOnly Property Height As Integer
            Get
                Return _height
            End Get
        End Property

    End Class

End Namespace
