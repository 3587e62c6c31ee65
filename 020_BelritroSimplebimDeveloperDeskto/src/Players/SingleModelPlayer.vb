' Tracks the one model that a player has open within a cube, along with the active model view, its
' view module and the initial table, row and column views. The constructor registers this instance
' with its CubePlayer. That player's BeforeCubeClose and BeforeModelClose events then drive
' CloseModel, so model state is torn down before the cube or that model goes away. OpenModel
' closes any earlier model first, records the new one, sets the suppress flag and stores a
' settings entry in the cube; CloseModel clears all of this. Public events cover view activation,
' configuration, reload, selection, drag-drop, palette and tool notifications.
Imports System.Windows.Forms
Imports Belritro.Simplebim.Developer.Core.CommandBroker
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.PaletteManagement
Imports Belritro.Simplebim.Developer.Core.Runtime
Imports Belritro.Simplebim.Developer.Desktop.Loader
Imports Belritro.Simplebim.Localization

Namespace Players

    Partial Public Class SingleModelPlayer
        Private _moduleLoader As ModuleLoader
        Private _applicationFrame As IApplicationFrame

#Region " Construction "

        ''' <summary>
        ''' Registers with the cube player, then builds the view info around this instance and sets
        ''' up palette instances. The suppress flag starts False, so no model counts as open.
        ''' </summary>
        Public Sub New(cubePlayer As CubePlayer, moduleLoader As ModuleLoader, applicationFrame As IApplicationFrame)
            _cubePlayer = cubePlayer
            _cubePlayer.SetSingleModelPlayer(Me)
            _activeModelViewInfo = New ModelViewInfo(Me)
            _moduleLoader = moduleLoader
            _applicationFrame = applicationFrame
            InitPaletteInstances()
            _suppressActiveModelViewReset = False
        End Sub

#End Region

#Region " properties "

        Public ReadOnly Property ApplicationFrame As IApplicationFrame
            Get
                Return _applicationFrame
            End Get
        End Property

        Public ReadOnly Property Cube As Cube
            Get
                ' Reads through the player on each call rather than caching, so it follows
                ' whichever cube the player currently holds.
                Return CubePlayer.Cube
            End Get
        End Property

        Private WithEvents _cubePlayer As CubePlayer

        Public ReadOnly Property CubePlayer() As CubePlayer
            Get
                Return _cubePlayer
            End Get
        End Property

        ''' <summary>
        ''' Closing the model first keeps _activeModel from outliving its cube, and CloseModel still
        ''' needs Cube.Settings while the cube is open.
        ''' </summary>
        Private Sub _cubePlayer_BeforeCubeClose(sender As CubePlayer, e As EventArgs) Handles _cubePlayer.BeforeCubeClose
            CloseModel()
        End Sub

        Private WithEvents _activeModel As Model

        Public ReadOnly Property ActiveModel As Model
            Get
                Return _activeModel
            End Get
        End Property

        ''' <summary>
        ''' True only for a set, undisposed model. ActiveModel itself can still return a disposed
        ''' instance if it was disposed while CloseModel never ran.
        ''' </summary>
        Public ReadOnly Property HasActiveModel As Boolean
            Get
                Return _activeModel IsNot Nothing AndAlso Not _activeModel.IsDisposed
            End Get
        End Property


        Private WithEvents _activeModelViewModule As IModelViewModule

        Private WithEvents _activeModelView As DataModelView.ModelView

        Private _activeModelViewInfo As ModelViewInfo

#End Region

#Region " Initialization "

#Region " init model manager "

        Private _activeModelViewID As Guid

#End Region

#Region " init palette manager "

        Private WithEvents _paletteInstanceBroker As IPaletteInstanceBroker

#End Region

#Region " init model ViewX "


        ''' <summary>
        ''' CloseModel replaces these with empty collections. Until the first close they keep their
        ''' default value of Nothing.
        ''' </summary>
        Private InitialTableView As TableViewCollection
        Private InitialRowView As RowViewCollection
        Private InitialColumnView As ColumnViewCollection

        Private InitialTableViewModuleID As Guid
        Private InitialRowViewModuleID As Guid
        Private InitialColumnViewModuleID As Guid

        ''' <summary>
        ''' True from OpenModel until CloseModel. The BeforeModelClose handler uses it as the marker
        ''' that a model is open.
        ''' </summary>
        Private _suppressActiveModelViewReset As Boolean

#End Region

#Region " open model "

        ''' <summary>
        ''' Keeps at most one model open: a previous model is closed first, which clears its views
        ''' and settings, before the new one is recorded.
        ''' </summary>
        Private Sub OpenModel(model As Model)
            If model Is Nothing Then Throw New ArgumentNullException("")
            If _activeModel IsNot Nothing Then
                CloseModel()
            End If
            _activeModel = model
            _suppressActiveModelViewReset = True
            ' Stores the model's key as text in the cube's settings, replacing any earlier entry
            ' under the same name.
            Cube.Settings.AddOrReplace("", New Core.Settings.StandaloneSettings(model.Key.Value.ToString()))
        End Sub

#End Region

#Region " close model "

#Region " close model "

        ''' <summary>
        ''' Returns at once when nothing is open, so a second call from the other close event does
        ''' nothing. Otherwise it drops the view, module and model references, starts fresh initial
        ''' view collections and clears the flag before touching the settings.
        ''' </summary>
        Private Sub CloseModel()
            If _activeModel Is Nothing Then Return
            _activeModelView = Nothing
            _activeModelViewModule = Nothing
            _activeModel = Nothing
            InitialTableView = New TableViewCollection()
            InitialRowView = New RowViewCollection()
            InitialColumnView = New ColumnViewCollection()
            _suppressActiveModelViewReset = False
            Cube.Settings.Remove("")
            Cube.Settings.Remove("")
        End Sub

        Private Sub _cubePlayer_BeforeModelClose(sender As CubePlayer, e As ModelEventArgs) Handles _cubePlayer.BeforeModelClose
            ' Only the model this player opened is closed here. The flag is True only between
            ' OpenModel and CloseModel, when _activeModel is set, and AndAlso keeps
            ' _activeModel.Key from being read otherwise.
            If _suppressActiveModelViewReset AndAlso e.Model.Key.Equals(_activeModel.Key) Then
                CloseModel()
            End If
        End Sub

#End Region

#End Region

#End Region

#Region " events "

        ''' <summary>
        ''' Before and after pairs let handlers act ahead of and following each change to the active
        ''' view's model, configuration or reload.
        ''' </summary>
        Public Event BeforeActiveModelViewModelChange As BeforeActiveModelViewModelChangeEventHandler

        Public Event ActiveModelViewModelChanged As ActiveModelViewModelChangedEventHandler

        Public Event BeforeModelViewActivate As BeforeModelViewActivateEventHandler
        Public Event ModelViewActivated As ModelViewActivatedEventHandler


        Public Event BeforeActiveModelViewConfigurationChange As BeforeActiveModelViewConfigurationChangeEventHandler

        Public Event ActiveModelViewConfigurationChanged As ActiveModelViewConfigurationChangedEventHandler

        Public Event BeforeActiveModelViewReload As BeforeActiveModelViewReloadEventHandler

        Public Event ActiveModelViewReloaded As ActiveModelViewReloadedEventHandler

        Public Event TableViewSelectionChanged As TableViewSelectionChangedEventHandler
        Public Event ColumnViewSelectionChanged As ColumnViewSelectionChangedEventHandler
        Public Event RowViewSelectionChanged As RowViewSelectionChangedEventHandler

        Public Event DragDropLanded As DragDropLandedEventHandler

        Public Event OpenWorkspaceRequested As OpenWorkspaceRequestedEventHandler

        Public Event PaletteInstanceAdded As PaletteInstanceAddedEventHandler

        Public Event PaletteInstanceRemoved As PaletteInstanceRemovedEventHandler

        Public Event MessageSent As MessageSentEventHandler
        Public Event BeforeRunTool As BeforeRunToolEventHandler
        Public Event ToolRun As ToolRunEventHandler

#End Region

    End Class

End Namespace
