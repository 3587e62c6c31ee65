' Abstract base that gives every workspace panel a Guid from Guid.NewGuid at construction,
' readable within the assembly. Subclasses must implement the Friend step that collects canvas
' palette panels into a list.
Namespace Workspace
    Public MustInherit Class WorkspacePanelBase
        Inherits WorkspaceComponentBase

#Region "Variables"
        Private _guid As Guid
#End Region

        Protected Sub New()
            _guid = Guid.NewGuid()
        End Sub

        Protected Sub New(relativeExtent As Integer)
            MyBase.New(relativeExtent)
            _guid = Guid.NewGuid()
        End Sub

#Region "Instance Properties"
        Friend ReadOnly Property GuidInternal As Guid
            Get
                Return _guid
            End Get
        End Property

#End Region

#Region "Instance Methods"
        Friend MustOverride Sub EnqueueCanvasPanelsOfSameWorkspace(actualCanvasPanel As WorkspacePalettePanel, items As List(Of WorkspacePalettePanel))
#End Region
    End Class

End Namespace
