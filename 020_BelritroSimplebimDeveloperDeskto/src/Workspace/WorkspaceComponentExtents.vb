' Holds a workspace component's size preferences: a relative extent plus minimum and maximum
' extents in pixels, each pixel limit paired with a "fixed" flag. A value of zero or less counts
' as "not set", which the Has* properties report. Both shorter constructors chain into the
' three-argument one, which stores values through the property setters. The fixed flags are not
' constructor arguments, so they start False and are carried over only by Clone or by setting them
' directly.
Option Explicit On
Option Strict On
Option Infer Off

Namespace Workspace

    ''' <summary>
    ''' Relative and pixel extents of a workspace component.
    ''' </summary>
    Public Class WorkspaceComponentExtents

        Private _relativeExtent As Integer
        Private _minExtentInPixels As Integer
        Private _maxExtentInPixels As Integer

        ''' <summary>
        ''' Both flags default to False; nothing in this class reads them, so they only take effect
        ''' where callers check them.
        ''' </summary>
        Private _isMinExtentInPixelsFixed As Boolean
        Private _isMaxExtentInPixelsFixed As Boolean

        ''' <summary>
        ''' Chains to (0, 0, 0), so every Has* property of a default instance returns False.
        ''' </summary>
        Public Sub New()
            Me.New(0)
        End Sub

        Public Sub New(relativeExtent As Integer)
            Me.New(relativeExtent, 0, 0)
        End Sub

        Public Sub New(relativeExtent As Integer, minExtentInPixels As Integer, maxExtentInPixels As Integer)
            Me.RelativeExtent = relativeExtent
            Me.MinExtentInPixels = minExtentInPixels
            Me.MaxExtentInPixels = maxExtentInPixels
        End Sub

        Public ReadOnly Property HasRelativeExtent As Boolean
            Get
                ' Strictly positive only: the -1 that WorkspaceComponentBase passes when no extent
                ' is given yields False, the same as 0.
                Return _relativeExtent > 0
            End Get
        End Property

        Public Property RelativeExtent As Integer
            Get
                Return _relativeExtent
            End Get
            Set(value As Integer)
                _relativeExtent = value
            End Set
        End Property

        Public ReadOnly Property HasMinExtentInPixels As Boolean
            Get
                ' Reads through the property rather than the field; the result is the same because
                ' the getter returns the field unchanged.
                Return MinExtentInPixels > 0
            End Get
        End Property

        Public Property MinExtentInPixels As Integer
            Get
                Return _minExtentInPixels
            End Get
            Set(value As Integer)
                _minExtentInPixels = value
            End Set
        End Property

        Public Property IsMinExtentInPixelsFixed As Boolean
            Get
                Return _isMinExtentInPixelsFixed
            End Get
            Set(value As Boolean)
                _isMinExtentInPixelsFixed = value
            End Set
        End Property

        Public ReadOnly Property HasMaxExtentInPixels As Boolean
            Get
                Return _maxExtentInPixels > 0
            End Get
        End Property

        Public Property MaxExtentInPixels As Integer
            Get
                Return _maxExtentInPixels
            End Get
            Set(value As Integer)
                _maxExtentInPixels = value
            End Set
        End Property

        Public Property IsMaxExtentInPixelsFixed As Boolean
            Get
                Return _isMaxExtentInPixelsFixed
            End Get
            Set(value As Boolean)
                _isMaxExtentInPixelsFixed = value
            End Set
        End Property

        Public Function Clone() As WorkspaceComponentExtents
            ' Returns a separate instance, so later changes to the clone's properties do not
            ' affect this one.
            Dim clonedExtents As New WorkspaceComponentExtents(Me.RelativeExtent, Me.MinExtentInPixels, Me.MaxExtentInPixels)
            ' The constructor does not take the fixed flags, so they must be copied here; without
            ' these lines a clone would always have both flags False.
            clonedExtents.IsMinExtentInPixelsFixed = Me.IsMinExtentInPixelsFixed
            clonedExtents.IsMaxExtentInPixelsFixed = Me.IsMaxExtentInPixelsFixed
            Return clonedExtents
        End Function

    End Class

End Namespace
