' Abstract base for ribbon tools that adds display and state data on top of the key passed to
' RibbonItemBase: caption, tool key, description, tooltip, enabled, visible and group start.
' Enabled and Visible report real changes through their own events, while the other properties are
' plain stored values. Subclasses pick a constructor by how much they know at creation and may
' override CaptionResolved to supply a different displayed caption.
Namespace Ribbon
    Public MustInherit Class RibbonToolBase
        Inherits RibbonItemBase

        Private _caption As String 'Caption as shown in Ribbon Group
        Private _toolKey As String 'Respective Tool Key from Manifest
        Private _description As String
        Private _tooltip As String
        Private _enabled As Boolean
        Private _visible As Boolean
        Private _beginGroup As Boolean

        ''' <summary>
        ''' Only the key is set; caption and tooltip stay Nothing until assigned through their
        ''' properties.
        ''' </summary>
        Protected Sub New(ByVal key As String)
            MyBase.New(key)
        End Sub

        Protected Sub New(ByVal key As String, ByVal caption As String)
            MyBase.New(key)
            _caption = caption
        End Sub

        ''' <summary>
        ''' Chains to the key-and-caption constructor so the caption is stored before the tooltip.
        ''' </summary>
        Protected Sub New(ByVal key As String, ByVal caption As String, ByVal toolTipText As String)
            Me.New(key, caption)
            _tooltip = toolTipText
        End Sub

        Public Property Caption() As String
            Get
                Return _caption
            End Get
            Set(ByVal value As String)
                _caption = value
            End Set
        End Property

        ''' <summary>
        ''' The base version returns the stored caption unchanged; overrides can compute another
        ''' text while Caption keeps the raw value.
        ''' </summary>
        Public Overridable ReadOnly Property CaptionResolved() As String
            Get
                Return _caption
            End Get
        End Property

        Public Property ToolKey() As String
            Get
                Return _toolKey
            End Get
            Set(ByVal value As String)
                _toolKey = value
            End Set
        End Property

        Public Property Description() As String
            Get
                Return _description
            End Get
            Set(ByVal value As String)
                _description = value
            End Set
        End Property

        Public Property ToolTipText() As String
            Get
                Return _tooltip
            End Get
            Set(ByVal value As String)
                _tooltip = value
            End Set
        End Property

        Public Event EnabledChanged(ByVal sender As RibbonToolBase, ByVal e As System.EventArgs)

        Public Property Enabled() As Boolean
            Get
                Return _enabled
            End Get
            Set(ByVal value As Boolean)
                ' Both flags start False, so assigning False to a new tool raises no event; only a
                ' real switch, e.g. False to True, fires EnabledChanged, and the field is updated
                ' before handlers run so they read the new value.
                If _enabled <> value Then
                    _enabled = value
                    RaiseEvent EnabledChanged(Me, New System.EventArgs)
                End If
            End Set
        End Property

        Public Event VisibleChanged(ByVal sender As RibbonToolBase, ByVal e As System.EventArgs)

        Public Property Visible() As Boolean
            Get
                Return _visible
            End Get
            Set(ByVal value As Boolean)
                ' Same rule as Enabled: no VisibleChanged is raised when the value is unchanged.
                If _visible <> value Then
                    _visible = value
                    RaiseEvent VisibleChanged(Me, New System.EventArgs)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Stored only; nothing here reacts when it changes, unlike Enabled and Visible.
        ''' </summary>
        Public Property BeginGroup() As Boolean
            Get
                Return _beginGroup
            End Get
            Set(ByVal value As Boolean)
                _beginGroup = value
            End Set
        End Property

    End Class
End Namespace
