Namespace ReferenceGeometry
    ''' <summary>
    ''' Arguments for the Appearance2DChanged event.
    ''' </summary>
    Public NotInheritable Class Appearance2DChangedEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' The three flags are independent. One event can report several of them as True, or none,
        ''' so handlers should test each flag they depend on.
        ''' </summary>
        Private _appearance2D As Appearance2D
        Private _colorChanged As Boolean
        Private _lineWeightChanged As Boolean
        Private _linePatternChanged As Boolean

        ''' <summary>
        ''' Only this assembly can create these arguments. The flags are taken as passed, with no
        ''' check that at least one is True.
        ''' </summary>
        Friend Sub New(appearance2D As Appearance2D, colorChanged As Boolean, lineWeightChanged As Boolean, linePatternChanged As Boolean)
            _appearance2D = appearance2D
            _colorChanged = colorChanged
            _lineWeightChanged = lineWeightChanged
            _linePatternChanged = linePatternChanged
        End Sub

        ''' <summary>
        ''' Returns the changed appearance 2d.
        ''' </summary>
        Public ReadOnly Property Appearance2D As Appearance2D
            Get
                Return _appearance2D
            End Get
        End Property

        ''' <summary>
        ''' Returns whether the color of the appearance changed.
        ''' </summary>
        Public ReadOnly Property ColorChanged As Boolean
            Get
                Return _colorChanged
            End Get
        End Property

        ''' <summary>
        ''' Returns whether the lineWeight of the appearance changed.
        ''' </summary>
        Public ReadOnly Property LineWeightChanged As Boolean
            Get
                Return _lineWeightChanged
            End Get
        End Property

        ''' <summary>
        ''' Returns whether the linePattern of the appearance changed.
        ''' </summary>
        Public ReadOnly Property LinePatternChanged As Boolean
            Get
                Return _linePatternChanged
            End Get
        End Property
    End Class
End Namespace
