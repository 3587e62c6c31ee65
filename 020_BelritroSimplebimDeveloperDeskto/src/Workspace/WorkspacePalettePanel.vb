' Concrete palette panel that records a maximized flag and a canvas flag. When canvas panels are
' collected, it adds itself to the list unless it is the given panel. One constructor sets an
' extent; the other sets an index, a global name and the canvas flag.
Imports System.ComponentModel

Namespace Workspace
    <DebuggerDisplay("{DebuggerDisplayValue}")>
    Public NotInheritable Class WorkspacePalettePanel
        Inherits WorkspacePalettePanelBase

        Public Sub New(extent As Integer, paletteGuid As Guid)
            MyBase.New(extent, paletteGuid)

        End Sub

        Public Sub New(index As Integer, paletteGuid As Guid, globalName As String, isCanvas As Boolean)
            ' Passes -1 as the extent. Only this constructor sets the index and the canvas flag,
            ' so the extent overload leaves Index at 0 and IsCanvas False.
            MyBase.New(-1, paletteGuid, globalName)
            SetIndex(index)
            _isCanvas = isCanvas
        End Sub

        Friend Overrides Sub EnqueueCanvasPanelsOfSameWorkspace(actualCanvasPanel As WorkspacePalettePanel, items As List(Of WorkspacePalettePanel))
            ' GuidInternal is a new Guid for each panel, so only the very object passed is
            ' skipped. If the argument is Nothing, every panel is added.
            If actualCanvasPanel Is Nothing OrElse Not actualCanvasPanel.GuidInternal = GuidInternal Then
                items.Add(Me)
            End If
        End Sub

#Region "Variables"
        Private _isMaximized As Boolean
        Private _isCanvas As Boolean
#End Region

#Region "Instance Properties"
        Public Property IsMaximized As Boolean
            Get
                Return _isMaximized
            End Get
            Set(value As Boolean)
                _isMaximized = value
            End Set
        End Property

        Public ReadOnly Property IsCanvas As Boolean
            Get
                Return _isCanvas
            End Get
        End Property

        <EditorBrowsable(EditorBrowsableState.Never)>
        Public ReadOnly Property DebuggerDisplayValue As String
            Get
                ' The Try lets a failing property read show its message in the debugger.
                Try
                    If HasGlobalName = True Then
                        Return String.Format("Palette, {0}, {1}", PaletteGuid, GlobalName)
                    Else
                        Return PaletteGuid.ToString
                    End If
                Catch ex As Exception
                    Return ex.Message
                End Try
            End Get
        End Property
#End Region

    End Class
End Namespace
