' Holds a template instruction to move and/or rotate a target, keeping each coordinate and the
' rotation as raw strings and parsing them to doubles through TemplateEngine.ParseNullableDouble,
' with 0.0 passed as the default, each time a resolved property is read. A running rotation
' offset, built up by AddRotation, is added to or subtracted from the parsed rotation when it is
' resolved, so earlier calls change later results. Validity depends on the pivot flag: with it,
' both a move and a rotation are needed; without it, either one is enough.
Namespace TemplateItem

    Public Class MoveAndRotate

        Inherits ModelDataItemBase

        Private _x As String
        Private _y As String
        Private _z As String
        Private _r As String

        '-- Modified to keep track of changes in rotation for adding 
        '   rotation if ref. other object in a composite
        Private _rFactor As Double

        Private _absolute As String

        Private _target As MoveAndRotateTarget

        Private _rotate_around_pivot_point As Boolean

        Public ReadOnly Property X As String
            Get
                Return _x
            End Get
        End Property

        Public ReadOnly Property HasX As Boolean
            Get
                ' Presence is judged on the raw text only, not on whether it parses as a number.
                Return Not String.IsNullOrEmpty(_x)
            End Get
        End Property

        Public ReadOnly Property XResolved As Double
            Get
                ' Parsed again on every read; nothing is cached.
                Return TemplateEngine.ParseNullableDouble(_x, 0.0).Value
            End Get
        End Property

        Public ReadOnly Property Y As String
            Get
                Return _y
            End Get
        End Property

        Public ReadOnly Property HasY As Boolean
            Get
                Return Not String.IsNullOrEmpty(_y)
            End Get
        End Property

        Public ReadOnly Property YResolved As Double
            Get
                Return TemplateEngine.ParseNullableDouble(_y, 0.0).Value
            End Get
        End Property

        Public ReadOnly Property Z As String
            Get
                Return _z
            End Get
        End Property

        Public ReadOnly Property HasZ As Boolean
            Get
                Return Not String.IsNullOrEmpty(_z)
            End Get
        End Property

        Public ReadOnly Property ZResolved As Double
            Get
                Return TemplateEngine.ParseNullableDouble(_z, 0.0).Value
            End Get
        End Property

        '-- In degrees
        Public ReadOnly Property HasRotation As Boolean
            Get
                Return Not String.IsNullOrEmpty(_r)
            End Get
        End Property

        '-- In degrees
        Public ReadOnly Property Rotation As String
            Get
                Return _r
            End Get
        End Property

        '-- In degrees
        Public ReadOnly Property RotationResolved As Double
            Get
                '-- Returns rotation and keeps track of added rotations
                Return ((TemplateEngine.ParseNullableDouble(_r, 0.0).Value + _rFactor) Mod 360)
            End Get
        End Property

        '-- In degrees, to keep track of the rotation after addition... used for recursive call 
        '   to keep track of rotation
        Public ReadOnly Property RotationResolvedChange As Double
            Get
                '-- Returns rotation and keeps track of added rotations
                Return ((TemplateEngine.ParseNullableDouble(_r, 0.0).Value - _rFactor) Mod 360)
            End Get
        End Property

        ''' <summary>
        ''' Adds to _rFactor, which RotationResolved adds to and RotationResolvedChange subtracts
        ''' from the parsed rotation before Mod 360. For example, with rotation "90" after
        ''' AddRotation(300), they give (90+300) Mod 360 = 30 and (90-300) Mod 360 = -210, because
        ''' VB Mod keeps the sign of the dividend. Nothing in this class resets the offset, so every
        ''' call affects all later reads.
        ''' </summary>
        Public Sub AddRotation(ByVal value As Double)

            '-- We keep track of all rotations in this fellow
            Me._rFactor += value

        End Sub

        Public ReadOnly Property Absolute As String
            Get
                Return _absolute
            End Get
        End Property

        Public ReadOnly Property AbsoluteResolved As Boolean
            Get
                If (String.IsNullOrEmpty(Me.Absolute)) Then
                    Return False
                Else
                    ' ToUpper makes the match case-insensitive, so "absolute" and "Absolute" both
                    ' give True, and any other text gives False.
                    Return Me.Absolute.ToUpper = "ABSOLUTE"
                End If
            End Get
        End Property

        Public Function HasMove() As Boolean
            ' True when at least one coordinate has text; rotation alone does not count as a move.
            Return ((Me.HasX) Or (Me.HasY) Or Me.HasZ)
        End Function

        '-- Target of move and rotate
        Public ReadOnly Property Target As MoveAndRotateTarget
            Get
                Return _target
            End Get
        End Property

        Public ReadOnly Property RotateAroundPivotPoint As Boolean
            Get
                Return _rotate_around_pivot_point
            End Get
        End Property

        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                '-- Valid if rotate around pt has move as well
                If (Me.RotateAroundPivotPoint) Then
                    ' For example, rotation "45" with no coordinates is invalid when the pivot
                    ' flag is set and valid when it is not.
                    Return Me.HasMove And Me.HasRotation
                Else
                    Return Me.HasMove Or Me.HasRotation
                End If
            End Get
        End Property


        ''' <summary>
        ''' Values are stored as given and none are parsed here, so badly formed text only has an
        ''' effect when a resolved property is read.
        ''' </summary>
        Public Sub New(x As String, y As String, z As String, rotation As String, absolute As String, target As MoveAndRotateTarget, rotateAroundPivotPoint As Boolean)
            _x = x
            _y = y
            _z = z
            _r = rotation
            _absolute = absolute
            _target = target
            _rotate_around_pivot_point = rotateAroundPivotPoint
        End Sub
    End Class

End Namespace
