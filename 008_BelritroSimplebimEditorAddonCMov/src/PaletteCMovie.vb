' Supplies a palette module that builds one ControlCMovie on first use and hands it out as both
' its user control and its configuration source. The control is built with whatever player is held
' at that moment, so SetPlayer reaches the control only if it runs before the first GetForm call.
' Load and TakenFromCache both apply this module's palette to the control. Unload releases the
' control and drops it, so the next access builds a new one. RaiseCaptionChanged lets friend code
' raise CaptionChanged with this module as sender.
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Desktop
Imports Belritro.Simplebim.Developer.Desktop.Players

Namespace Belritro.Simplebim.Editor.Addon.CMovie

Public Class PaletteCMovie
    Implements IPaletteModule, IWithModuleConfiguration, ICacheableModule
    Implements IPaletteModuleEvents

    ''' <summary>
    ''' A fixed identifier that is the same for every instance, unlike InstanceGuid, which differs
    ''' per object.
    ''' </summary>
    Public ReadOnly Property Guid As Guid Implements IModule.Guid
        Get
            Return New Guid("D159F647-7E14-4210-92FC-C790CBD12BF0")
        End Get
    End Property

    Private CMovieControl As ControlCMovie

    Friend Function GetForm() As ControlCMovie
        ' Lazy creation: Unload resets the field to Nothing, so a later call builds a new control
        ' bound to the current player.
        If CMovieControl Is Nothing Then
            CMovieControl = New ControlCMovie(_Player)
        End If
        Return CMovieControl
    End Function

    Private _InstanceGuid As Guid

    Public ReadOnly Property InstanceGuid As Guid Implements IPaletteModule.InstanceGuid
        Get
            ' Generated on the first read and then kept, so one object reports a single stable
            ' value for its lifetime.
            If _InstanceGuid = Guid.Empty Then
                _InstanceGuid = Guid.NewGuid
            End If
            Return _InstanceGuid
        End Get
    End Property
    Public ReadOnly Property Enabled As Boolean Implements IPaletteModule.Enabled
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property Name As String Implements IPaletteModule.Name
        Get
            Return "CMovie"
        End Get
    End Property

    Public ReadOnly Property Description As String Implements IPaletteModule.Description
        Get
            Return "CMovie korálové útesy"
        End Get
    End Property

    Public ReadOnly Property Image As Bitmap Implements IPaletteModule.Image
        Get
            Return Nothing
        End Get
    End Property

    Public Sub Load() Implements IPaletteModule.Load
        GetForm().ApplyPalette(Me)
    End Sub


    Private _Player As SingleModelPlayer
    Public Sub SetPlayer(player As SingleModelPlayer) Implements IPaletteModule.SetPlayer
        Me._Player = player
    End Sub

    Public Sub Unload() Implements IPaletteModule.Unload
        ' The guard makes repeated Unload calls, or an Unload before any use, do nothing.
        If CMovieControl IsNot Nothing Then
            CMovieControl.ReleaseResources()
            CMovieControl = Nothing
        End If
    End Sub

    Public ReadOnly Property UserControl As UserControl Implements IPaletteModule.UserControl
        Get
            Return GetForm()
        End Get
    End Property

    Public ReadOnly Property Configuration As ModuleConfiguration Implements IWithModuleConfiguration.Configuration
        Get
            Return GetForm().GetModuleConfiguration()
        End Get
    End Property

    Public Event CaptionChanged As IPaletteModuleEvents.CaptionChangedEventHandler Implements IPaletteModuleEvents.CaptionChanged

    Friend Sub RaiseCaptionChanged(s As String)
        RaiseEvent CaptionChanged(Me, New PaletteCaptionChangedEventArgs(s))
    End Sub

    Public Sub PutIntoCache() Implements ICacheableModule.PutIntoCache

    End Sub

    ''' <summary>
    ''' If Unload came first, GetForm builds a new control here before the palette is applied.
    ''' </summary>
    Public Sub TakenFromCache() Implements ICacheableModule.TakenFromCache
        GetForm().ApplyPalette(Me)
    End Sub

End Class
End Namespace
