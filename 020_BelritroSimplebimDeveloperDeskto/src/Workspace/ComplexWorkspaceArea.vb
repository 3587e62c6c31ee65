' Describes a workspace area made of a list of panels and an optional nested area of the same
' type, so areas can nest to any depth through NestedArea.
Namespace Workspace
    Public Class ComplexWorkspaceArea
        Inherits WorkspaceAreaBase

        Private _panels As List(Of WorkspacePanelBase)

        Private _nestedArea As ComplexWorkspaceArea

        Public ReadOnly Property Panels As List(Of WorkspacePanelBase)
            Get
                Return _panels
            End Get
        End Property

        Public Property NestedArea As ComplexWorkspaceArea
            Get
                Return _nestedArea
            End Get
            Set(value As ComplexWorkspaceArea)
                _nestedArea = value
            End Set
        End Property

        ''' <summary>
        ''' True whenever NestedArea holds an area, and False after it is set to Nothing.
        ''' </summary>
        Public ReadOnly Property HasNestedArea As Boolean
            Get
                Return _nestedArea IsNot Nothing
            End Get
        End Property

    End Class

End Namespace
