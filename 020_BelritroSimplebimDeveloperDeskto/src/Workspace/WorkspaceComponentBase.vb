Option Explicit On
Option Strict On
Option Infer Off

Namespace Workspace

    ''' <summary>
    ''' Base class for workspace components.
    ''' </summary>
    Public MustInherit Class WorkspaceComponentBase

        Private _initialExtents As WorkspaceComponentExtents

        ''' <summary>
        ''' Base constructor for workspace components.
        ''' </summary>
        Protected Sub New()
            ' -1 marks each extent as unset, so every Has property returns False.
            InitializeExtents(-1, -1, -1)
        End Sub

        ''' <summary>
        ''' Base constructor for workspace components.
        ''' </summary>
        Protected Sub New(relativeExtent As Integer)
            InitializeExtents(relativeExtent, -1, -1)
        End Sub

        ''' <summary>
        ''' Base constructor for workspace components.
        ''' </summary>
        Protected Sub New(extents As WorkspaceComponentExtents)
            ' Only the relative, min and max values are copied into a new instance, so the fixed
            ' flags of the argument are dropped. Later changes to the argument do not reach this
            ' component.
            If extents IsNot Nothing Then
                InitializeExtents(extents.RelativeExtent, extents.MinExtentInPixels, extents.MaxExtentInPixels)
            Else
                InitializeExtents(-1, -1, -1)
            End If
        End Sub

        ''' <summary>
        ''' Base constructor for workspace components.
        ''' </summary>
        Protected Sub New(relativeExtent As Integer, minExtentInPixels As Integer, maxExtentInPixels As Integer)
            InitializeExtents(relativeExtent, minExtentInPixels, maxExtentInPixels)
        End Sub

        Private Sub InitializeExtents(relativeExtent As Integer, minExtentInPixels As Integer, maxExtentInPixels As Integer)
            _initialExtents = New WorkspaceComponentExtents(relativeExtent, minExtentInPixels, maxExtentInPixels)
        End Sub

        ''' <summary>
        ''' Returns the stored instance, so changes made through it alter this component's initial
        ''' extents.
        ''' </summary>
        Public ReadOnly Property InitialExtents As WorkspaceComponentExtents
            Get
                Return _initialExtents
            End Get
        End Property

    End Class

End Namespace
