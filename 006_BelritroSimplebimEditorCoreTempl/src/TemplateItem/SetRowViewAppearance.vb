' Template item that describes how a table's rows look in a view: an optional color and a
' transparency given as text. Transparency is parsed through TemplateEngine.TryGetDouble on every
' read and clamped to the range 0 to 1. HasTransparency treats zero the same as no transparency.
' Only the table name decides whether the item is valid.
Imports System.Drawing

Namespace TemplateItem

    Public Class SetRowViewAppearance

        Inherits ModelViewItemBase

        Private _tableKeyOrName As String
        ''' <summary>
        ''' Nullable so that the two-argument constructor can leave the color unset; check HasColor
        ''' before reading Color, because reading .Value on an empty nullable throws
        ''' InvalidOperationException.
        ''' </summary>
        Private _color As Color?
        Private _transparency As String


        '-- Table to apply the apperance to 
        Public ReadOnly Property TableKeyOrName As String
            Get
                Return _tableKeyOrName
            End Get
        End Property

        '-- Color to apply to row view.
        Public ReadOnly Property Color As Color
            Get
                Return _color.Value
            End Get
        End Property

        Public ReadOnly Property HasColor As Boolean
            Get
                Return _color.HasValue
            End Get
        End Property

        Public ReadOnly Property Transparency As String
            Get
                Return _transparency
            End Get
        End Property

        Public ReadOnly Property TransparencyResolved As Double
            Get
                Dim d As Double
                ' Missing or unparseable text gives 0. Parsed values are clamped, for example
                ' "1.5" gives 1, "-0.2" gives 0 and "0.3" stays 0.3.
                If Not TemplateEngine.TryGetDouble(Me.Transparency, d) Then
                    Return 0R
                Else

                    If d < 0R Then
                        Return 0R
                    ElseIf d > 1R Then
                        Return 1R
                    Else
                        Return d
                    End If

                End If
            End Get
        End Property

        Public ReadOnly Property HasTransparency As Boolean
            Get
                ' A parsed 0, a negative value and unparseable text all count as no transparency.
                Return (Me.TransparencyResolved > 0R)
            End Get
        End Property

        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                Return (
                    (Not String.IsNullOrEmpty(Me.TableKeyOrName))
                    )
            End Get
        End Property


        Public Sub New(tableKeyOrName As String, transparency As String)
            _tableKeyOrName = tableKeyOrName
            _transparency = transparency
        End Sub

        Public Sub New(tableKeyOrName As String, color As Color, transparency As String)
            ' Chains to the two-argument constructor for the table and transparency, then sets the
            ' color so that HasColor becomes True.
            Me.New(tableKeyOrName, transparency)
            _color = color
        End Sub
    End Class

End Namespace
