' Describes one area of a free-form workspace layout. It keeps the extents and location handled by
' its base class, a flag marking canvas areas, a layout direction and a list of child panels that
' may be palettes or layout groups. RecurseForChildPanels flattens those children into palettes,
' and DebuggerDisplayValue supplies a one-line summary for the debugger.
Imports System.ComponentModel

Namespace Workspace
    <DebuggerDisplay("{DebuggerDisplayValue}")>
    Partial Public Class FreeWorkspaceArea
        Inherits WorkspaceAreaBase

        ''' <summary>
        ''' Indicates whether this workspace area contains canvas windows (these areas will necessary become subcanvases)
        ''' </summary>
        Private _IsCanvasArea As Boolean

        ''' <summary>
        ''' The panel list is created empty here, so Panels is never Nothing on a new area. Callers
        ''' fill it through Panels.Add.
        ''' </summary>
        Public Sub New(extents As WorkspaceComponentExtents, location As WorkspaceAreaLocation)
            MyBase.New(extents, location)
            _Panels = New List(Of WorkspacePanelBase)
        End Sub
        Public Property IsCanvasArea As Boolean
            Get
                Return _IsCanvasArea
            End Get
            Set(value As Boolean)
                _IsCanvasArea = value
            End Set
        End Property

        ''' <summary>
        ''' Derived from LayoutDirection on each read and holds no state of its own.
        ''' </summary>
        Public ReadOnly Property IsStacked As Boolean
            Get
                Return Me.LayoutDirection = WorkspaceLayoutDirection.Stacked
            End Get
        End Property

        Private _LayoutDirection As WorkspaceLayoutDirection
        Public Property LayoutDirection As WorkspaceLayoutDirection
            Get
                Return Me._LayoutDirection
            End Get
            Set(value As WorkspaceLayoutDirection)
                Me._LayoutDirection = value
            End Set
        End Property

        ''' <summary>
        ''' Child panels
        ''' </summary>
        Public ReadOnly Property Panels As List(Of WorkspacePanelBase)

        ''' <summary>
        ''' Appends to the given list without clearing it. Unlike AddPanelsToList in the complex
        ''' layout, children that are neither palettes nor groups are skipped rather than cast.
        ''' </summary>
        Friend Sub RecurseForChildPanels(panelsList As List(Of WorkspacePalettePanel))
            For Each workspacePanel As WorkspacePanelBase In Me.Panels
                If TypeOf workspacePanel Is WorkspacePalettePanel Then
                    panelsList.Add(CType(workspacePanel, WorkspacePalettePanel))

                ElseIf TypeOf workspacePanel Is WorkspaceLayoutGroup Then
                    For Each palette As WorkspacePalettePanel In CType(workspacePanel, WorkspaceLayoutGroup).Panels
                        panelsList.Add(palette)
                    Next
                End If
            Next
        End Sub


        <EditorBrowsable(EditorBrowsableState.Never)>
        Public ReadOnly Property DebuggerDisplayValue As String
            Get
                Dim value As String
                ' Any exception while building the text is caught and its message is shown
                ' instead. The count is Panels.Count, so a layout group counts as one entry no
                ' matter how many palettes it holds.
                Try
                    If Me.IsCanvasArea Then
                        value = String.Format(CStrSafe(GetText(27809)) & " - Location: {0}, Palette panels: {1}", Me.Location, Me.Panels.Count)
                    Else
                        value = String.Format(CStrSafe(GetText(27855)) & " - Location: {0}, Palette panels: {1}", Me.Location, Me.Panels.Count)
                    End If
                Catch ex As Exception
                    value = ex.Message
                End Try
                Return value
            End Get
        End Property

    End Class
End Namespace
