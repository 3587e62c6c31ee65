' Abstract base for palette panels. It holds the palette Guid, a configuration that every
' constructor creates, optional standalone settings, an index, an optional global name and an
' optional name override. Most values are plain settable properties. The index has no public
' setter and changes through the Friend SetIndex; the global name has no setter and comes from the
' constructor.
Namespace Workspace
    Partial Public MustInherit Class WorkspacePalettePanelBase
        Inherits WorkspacePanelBase

#Region "Variables"
        Private _paletteGuid As Guid
        Private _paletteConfiguration As Core.ModuleConfiguration
        Private _paletteSettings As Core.Settings.StandaloneSettings
        Private _index As Integer
        Private _globalName As String
        Private _paletteNameOverride As String
#End Region

        ''' <summary>
        ''' Leaves the palette Guid empty and the global name Nothing. The configuration is still
        ''' created, so PaletteConfiguration is not Nothing right after construction.
        ''' </summary>
        Protected Sub New()
            _paletteConfiguration = New Core.ModuleConfiguration
        End Sub

        Protected Sub New(extent As Integer, paletteGuid As Guid, Optional globalName As String = Nothing)
            MyBase.New(extent)
            _paletteGuid = paletteGuid
            _globalName = globalName
            _paletteConfiguration = New Core.ModuleConfiguration
        End Sub

#Region "Instance Properties"

        ''' <summary>
        ''' Friend, so only code in the same assembly can renumber a panel. WorkspacePalettePanel
        ''' calls it from its index constructor.
        ''' </summary>
        Friend Sub SetIndex(index As Integer)
            _index = index
        End Sub

        Public ReadOnly Property Index As Integer
            Get
                Return _index
            End Get
        End Property

        ''' <summary>
        ''' This is separate from GuidInternal. EnqueueCanvasPanelsOfSameWorkspace matches panels on
        ''' GuidInternal, not on this value.
        ''' </summary>
        Public Property PaletteGuid As Guid
            Get
                Return _paletteGuid
            End Get
            Set(value As Guid)
                _paletteGuid = value
            End Set
        End Property

        Public ReadOnly Property PaletteConfiguration As Core.ModuleConfiguration
            Get
                Return _paletteConfiguration
            End Get
        End Property

        Public ReadOnly Property HasPaletteSettings As Boolean
            Get
                ' True only once PaletteSettings holds a value other than Nothing; settings start
                ' as Nothing.
                Return _paletteSettings IsNot Nothing
            End Get
        End Property

        Public Property PaletteSettings As Core.Settings.StandaloneSettings
            Get
                Return _paletteSettings
            End Get
            Set(value As Core.Settings.StandaloneSettings)
                _paletteSettings = value
            End Set
        End Property

        Public ReadOnly Property GlobalName As String
            Get
                Return _globalName
            End Get
        End Property

        Public ReadOnly Property HasGlobalName As Boolean
            Get
                ' Both Nothing and an empty string count as no global name. WorkspacePalettePanel
                ' uses this to choose its debugger text.
                Return String.IsNullOrEmpty(GlobalName) = False
            End Get
        End Property

        Public Property PaletteNameOverride As String
            Get
                Return _paletteNameOverride
            End Get
            Set(value As String)
                _paletteNameOverride = value
            End Set
        End Property

#End Region

    End Class

End Namespace
