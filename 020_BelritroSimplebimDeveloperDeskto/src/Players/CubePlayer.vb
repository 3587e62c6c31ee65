' Holds one Cube at a time, creating, opening or disposing it, and re-raises the cube's model and
' merge events as its own events. A dictionary keyed by model-view instance GUID records the hosts
' built by GetModelViewInstance from modules the module loader supplies. Entries are dropped when
' their model is removed, and the whole dictionary is replaced when a cube is closed or created.
' The import and export methods do no work themselves; they only raise request events carrying
' their arguments. CloseActiveModel dereferences the player set by SetSingleModelPlayer, so that
' call must come first.
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Layers
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Runtime.Loader

Namespace Players

''' <summary>
''' Contains events, properties and action methods wor working with a Simplebim.Desktop cube.
''' A SingleModelPlayer utilizes an instance of this class.
''' </summary>
Public Class CubePlayer
Implements IModelViewLoader

    ''' <summary>
    ''' WithEvents ties the Handles clauses below to whatever cube is currently assigned; assigning
    ''' a new cube moves the handlers to it, and assigning Nothing detaches them.
    ''' </summary>
    Private WithEvents _cube As Cube
    Private _moduleLoader As Loader.ModuleLoader
    Private _singleModelPlayer As SingleModelPlayer
    Private _applicationFrame As IApplicationFrame
    Private _imageCustomizer As ImageCustomizer

    ''' <summary>
    ''' Maps each model-view instance GUID to the host that pairs a module instance with the model
    ''' it was created for.
    ''' </summary>
    Private _models As Dictionary(Of Guid, Global.ModelViewModules.ModelViewModuleInfo)
    Public Const METADATAKEY_ACTIVE_MODEL As String = "ACTIVE_MODEL"
    Public Const METADATAKEY_ACTIVE_MODELVIEW As String = "ACTIVE_MODELVIEW"

    Public Sub New(moduleLoader As Loader.ModuleLoader, applicationFrame As IApplicationFrame)
        _moduleLoader = moduleLoader
        _models = New Dictionary(Of Guid, Global.ModelViewModules.ModelViewModuleInfo)
        _imageCustomizer = New ImageCustomizer()
        _applicationFrame = applicationFrame
    End Sub

    Friend Sub SetSingleModelPlayer(player As SingleModelPlayer)
        _singleModelPlayer = player
    End Sub

    Private ReadOnly Property ModuleLoader As Loader.ModuleLoader
        Get
            Return _moduleLoader
        End Get
    End Property

    Private ReadOnly Property ModelViewHosts As Dictionary(Of Guid, Global.ModelViewModules.ModelViewModuleInfo)
        Get
            Return _models
        End Get
    End Property

#Region "Events"

    Public Event BeforeCubeNew(source As CubePlayer, e As EventArgs)
    Public Event NewCubeCreated(source As CubePlayer, e As EventArgs)

    Public Event BeforeCubeOpen(source As CubePlayer, e As EventArgs)
    Public Event CubeOpened(source As CubePlayer, e As EventArgs)

    Public Event BeforeCubeClose(source As CubePlayer, e As EventArgs)
    Public Event CubeClosed(source As CubePlayer, e As EventArgs)

    Public Event CubeSaved(source As CubePlayer, e As EventArgs)
    Public Event CubeSavedAs(source As CubePlayer, e As EventArgs)

    Public Event BeforeCubeMerge(source As CubePlayer, e As EventArgs)
    Public Event CubeMerged(source As CubePlayer, e As OperationResultEventArgs)

    ''' <summary>
    ''' Fires when a new Model has been created.
    ''' </summary>
    Public Event NewModelCreated(source As CubePlayer, e As ModelEventArgs)
    Public Event BeforeModelClose(source As CubePlayer, e As ModelEventArgs)
    Public Event ModelClosed(source As CubePlayer, e As EventArgs)

    Public Event ImportModelFromFileRequested(source As CubePlayer, e As ImportModelFileRequestEventArgs)
    Public Event ExportModelToFileRequested(source As CubePlayer, e As ExportModelToFileRequestEventArgs)

#End Region

#Region "MS: properties"

    ''' <summary>
    ''' Returns the player's cube (can be <c>Nothing</c> or empty)
    ''' </summary>
    Public ReadOnly Property Cube As Cube
        Get
            Return _cube
        End Get
    End Property

    ''' <summary>
    ''' Returns <c>True</c> if the player has a cube, else <c>False</c>
    ''' </summary>
    Public ReadOnly Property HasCube As Boolean
        Get
            Return _cube IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property ApplicationFrame As IApplicationFrame
        Get
            Return _applicationFrame
        End Get
    End Property

#End Region

#Region "MS: methods"

    ''' <summary>
    ''' CloseCube returns early for a missing or empty cube without resetting the host dictionary,
    ''' so the dictionary is replaced here as well to guarantee the new cube starts with no hosts.
    ''' </summary>
    Public Sub NewCube()

        CloseCube()

        _models = New Dictionary(Of Guid, Global.ModelViewModules.ModelViewModuleInfo)

        RaiseEvent BeforeCubeNew(Me, New EventArgs)

        _cube = New Cube()

        RaiseEvent NewCubeCreated(Me, New EventArgs)

    End Sub

    ''' <summary>
    ''' Opens with no reference validation and without dropping invalid references.
    ''' </summary>
    Public Sub OpenCube(stream As IO.FileStream)
        OpenCube(stream, Nothing, False, False)
    End Sub

    Public Sub OpenCube(stream As IO.FileStream, refGeomStorageType As ReferenceGeometry.GeometryStorageType, validateReferencesInStream As Boolean,
                        dropInvalidReferencesInCubeStream As Boolean)

        OpenCube(stream, refGeomStorageType, validateReferencesInStream, dropInvalidReferencesInCubeStream, Nothing)

    End Sub

    ''' <summary>
    ''' Any non-empty current cube is disposed first; the new Cube is given this player, which
    ''' implements IModelViewLoader. If the constructor throws, CubeOpened is not raised and _cube
    ''' stays as CloseCube left it.
    ''' </summary>
    Public Sub OpenCube(stream As IO.FileStream, refGeomStorageType As ReferenceGeometry.GeometryStorageType, validateReferencesInStream As Boolean,
                        dropInvalidReferencesInCubeStream As Boolean, cubeModelLayer As ICubeModelLayer)

        CloseCube()

        RaiseEvent BeforeCubeOpen(Me, New EventArgs)

        _cube = New Cube(stream, Me, refGeomStorageType, validateReferencesInStream, dropInvalidReferencesInCubeStream, cubeModelLayer)

        RaiseEvent CubeOpened(Me, New EventArgs)

    End Sub

    ''' <summary>
    ''' Raises the event only; nothing is written to disk here.
    ''' </summary>
    Public Sub NotifyCubeSaved()

        RaiseEvent CubeSaved(Me, New EventArgs)

    End Sub

    Public Sub NotifyCubeSavedAs()
        RaiseEvent CubeSavedAs(Me, New EventArgs)
    End Sub

    ''' <summary>
    ''' An empty cube is neither disposed nor cleared and no close events fire, so it stays assigned
    ''' and the host dictionary is kept.
    ''' </summary>
    Private Sub CloseCube()

        If Not HasCube Then Exit Sub

        If _cube.IsEmpty Then Exit Sub

        ' BeforeCubeClose fires before Dispose so subscribers can still read the cube.
        RaiseEvent BeforeCubeClose(Me, New EventArgs)

        _cube.Dispose()

        _cube = Nothing

        _models = New Dictionary(Of Guid, Global.ModelViewModules.ModelViewModuleInfo)

        RaiseEvent CubeClosed(Me, New EventArgs)

    End Sub

    ''' <summary>
    ''' Requires a cube; when none is assigned, Cube is Nothing and the call fails.
    ''' </summary>
    Public Function NewModel() As Model

        Return Cube.Models.Add()

    End Function

    Public Sub CloseModel(model As Model)

        RemoveModel(model)

    End Sub

    ''' <summary>
    ''' Reports warning 404 instead of throwing when the single-model player has no active model.
    ''' </summary>
    Public Sub CloseActiveModel()

        Dim activeModel = _singleModelPlayer.ActiveModel

        If activeModel Is Nothing Then
            Core.Application.ReportWarning(404)
        Else
            RemoveModel(activeModel)
        End If

    End Sub

    ''' <summary>
    ''' The GUIDs are collected into a separate list first because removing entries from the
    ''' dictionary while enumerating it would throw.
    ''' </summary>
    Private Sub RemoveModel(model As Model)

        'Get Model Views Of Particular Model

        Dim guids = GetModelViewGuids(model)

        For Each guid In guids

            'Remove from Dictionary

            _models.Remove(guid)

        Next

        ' Model-view hosts are removed before the model itself, so no entry is left pointing at a
        ' model the cube no longer holds.
        Cube.Models.Remove(model.Key)

    End Sub

    ''' <summary>
    ''' Only raises ImportModelFromFileRequested; a subscriber must perform the import. The shorter
    ''' overloads below fill missing arguments with an empty file name, Guid.Empty for
    ''' dravaRexequenceGuid and Nothing for the configuration override.
    ''' </summary>
    Public Sub ImportModelFromFile(fileName As String, dravaRexequenceGuid As Guid,
                                   modelViewGuid As Guid, cubifierConfigrationOverride As ModuleConfiguration)

        RaiseEvent ImportModelFromFileRequested(Me, New ImportModelFileRequestEventArgs(fileName, dravaRexequenceGuid,
                                                                                        modelViewGuid, cubifierConfigrationOverride))

    End Sub

    Public Sub ImportModelFromFile(fileName As String, dravaRexequenceGuid As Guid, modelViewGuid As Guid)

        ImportModelFromFile(fileName, dravaRexequenceGuid, modelViewGuid, Nothing)

    End Sub

    Public Sub ImportModelFromFile(dravaRexequenceGuid As Guid, modelViewGuid As Guid)

        ImportModelFromFile("", dravaRexequenceGuid, modelViewGuid)

    End Sub

    Public Sub ImportModelFromFile(fileName As String, modelViewGuid As Guid)

        ImportModelFromFile(fileName, Guid.Empty, modelViewGuid)

    End Sub

    Public Sub ImportModelFromFile(fileName As String, modelViewGuid As Guid, cubifierConfiguration As ModuleConfiguration)

        ImportModelFromFile(fileName, Guid.Empty, modelViewGuid, cubifierConfiguration)

    End Sub

    Public Sub ImportModelFromFile(modelViewGuid As Guid)

        ImportModelFromFile("", Guid.Empty, modelViewGuid)

    End Sub

#End Region

#Region "ExportModel"

    ''' <summary>
    ''' Only raises ExportModelToFileRequested; the shorter overloads pass an empty file name and
    ''' Guid.Empty for the missing arguments.
    ''' </summary>
    Public Sub ExportModelToFile(modelView As ModelView, fileName As String, dedravaRexequenceGuid As Guid)
        RaiseEvent ExportModelToFileRequested(Me, New ExportModelToFileRequestEventArgs(modelView, fileName, dedravaRexequenceGuid))
    End Sub

    Public Sub ExportModelToFile(modelView As ModelView, dedravaRexequenceGuid As Guid)
        ExportModelToFile(modelView, "", dedravaRexequenceGuid)
    End Sub

    Public Sub ExportModelToFile(modelView As ModelView)
        ExportModelToFile(modelView, "", Guid.Empty)
    End Sub

#End Region

#Region "Methods: event handlers"

    ''' <summary>
    ''' Cube events carry only a model key, so the model is looked up in the cube here and
    ''' subscribers receive the Model object itself.
    ''' </summary>
    Private Sub Cube_ModelAdded(sender As Cube, e As DataModel.ModelEventArgs) Handles _cube.ModelAdded

        RaiseEvent NewModelCreated(Me, New ModelEventArgs(_cube.Models.Item(e.ModelKey)))

    End Sub

    Private Sub Cube_BeforeModelClose(sender As Cube, e As DataModel.ModelEventArgs) Handles _cube.BeforeModelClose

        RaiseEvent BeforeModelClose(Me, New ModelEventArgs(_cube.Models.Item(e.ModelKey)))

    End Sub

    ''' <summary>
    ''' Unlike the two handlers above, ModelClosed passes no model information onward.
    ''' </summary>
    Private Sub Cube_ModelClosed(sender As Cube, e As DataModel.ModelEventArgs) Handles _cube.ModelClosed

        RaiseEvent ModelClosed(Me, New EventArgs)

    End Sub

    ''' <summary>
    ''' The cube's own event arguments are forwarded unchanged for both merge events.
    ''' </summary>
    Private Sub Cube_BeforeMergeStream(sender As Cube, e As EventArgs) Handles _cube.BeforeMergeStream

        RaiseEvent BeforeCubeMerge(Me, e)

    End Sub

    Private Sub Cube_StreamMerged(sender As Cube, e As OperationResultEventArgs) Handles _cube.StreamMerged

        RaiseEvent CubeMerged(Me, e)

    End Sub

    ''' <summary>
    ''' Returns Nothing for an unknown type GUID rather than calling the loader's lookup.
    ''' </summary>
    Public Function GetModelViewInfo(guid As Guid) As ModuleInfo

        If Not _moduleLoader.ModelViewExists(guid) Then

            Return Nothing

        End If

        Return _moduleLoader.GetModelViewInfo(guid)

    End Function

    ''' <summary>
    ''' Passing Nothing as the ByRef instance GUID lets GetModelViewInstance choose the GUID, and
    ''' because a literal is passed, the chosen GUID is not returned to this caller.
    ''' </summary>
    Public Function AddModelView(modelViewGuid As Guid, model As Model) As ModelView

        Return GetModelViewInstance(modelViewGuid, Nothing, model)

    End Function

    ''' <summary>
    ''' Returns Nothing when the loader does not know the type GUID. The instance GUID is resolved
    ''' in place: an empty value is replaced by the host's own InstanceGuid, and a value already in
    ''' the dictionary is replaced by a new random GUID, so Add never fails on a duplicate key. For
    ''' example, a caller passing G that is already registered gets a fresh GUID back through the
    ''' ByRef parameter.
    ''' </summary>
    Public Function GetModelViewInstance(modelViewTypeGuid As Guid, ByRef modelViewInstanceGuid As Guid, model As Model) As ModelView Implements IModelViewLoader.GetModelViewInstance

        GetModelViewInstance = Nothing

        If ModuleLoader.ModelViewExists(modelViewTypeGuid) Then

            ' DirectCast throws if the loaded module does not implement IModelViewModule.
            Dim moduleViewInstance As Core.Runtime.IModelViewModule = ModuleLoader.GetModelView(modelViewTypeGuid)
            ' The module receives the player before the ModelViewModuleInfo is built around it.
            DirectCast(moduleViewInstance, IModelViewModule).SetPlayer(_singleModelPlayer)
            Dim modelPlayer As New Global.ModelViewModules.ModelViewModuleInfo(moduleViewInstance, model)
            Dim modelView As ModelView = modelPlayer.ModelView

            If modelViewInstanceGuid.Equals(Guid.Empty) Then
                modelViewInstanceGuid = modelPlayer.InstanceGuid
            End If

            If ModelViewHosts.ContainsKey(modelViewInstanceGuid) Then
                modelViewInstanceGuid = Guid.NewGuid()
            End If

            ' The host is registered before the view is added to the model, using the same
            ' instance GUID in both places.
            ModelViewHosts.Add(modelViewInstanceGuid, modelPlayer)

            model.ModelViews.Add(modelView, modelViewTypeGuid, modelViewInstanceGuid)

            GetModelViewInstance = modelView

        End If

    End Function

    ''' <summary>
    ''' Throws ArgumentException when the GUID is not a registered instance; the reload itself is
    ''' delegated to the hosted view.
    ''' </summary>
    Public Sub ReloadModelView(guid As Guid, collectChangeInfo As Boolean, Optional geometryChanged As Boolean = True)

        If Not ModelViewHosts.ContainsKey(guid) Then Throw New ArgumentException("Guid is not set to an existing model view.", "guid")

        ModelViewHosts(guid).ModelView.ReloadModel(collectChangeInfo, geometryChanged, False)

    End Sub

    ''' <summary>
    ''' Linear scan comparing model keys; returns an empty list when the model has no hosted views.
    ''' </summary>
    Friend Function GetModelViewGuids(model As Model) As List(Of Guid)

        GetModelViewGuids = New List(Of Guid)()

        For Each keypair In _models

            If keypair.Value.Model().Key = model.Key Then

                GetModelViewGuids.Add(keypair.Key)

            End If

        Next

    End Function

    ''' <summary>
    ''' A disposed model yields warning 404 and an empty list, not Nothing. Otherwise an entry must
    ''' match both the type GUID and the model key.
    ''' </summary>
    Public Function GetModelViewInstanceGuids(model As Model, typeGuid As Guid) As List(Of Guid)

        GetModelViewInstanceGuids = New List(Of Guid)()

        If model.IsDisposed Then
            Core.Application.ReportWarning(404)
            Exit Function
        End If

        For Each keyPair In _models

            If keyPair.Value.TypeGuid().Equals(typeGuid) AndAlso keyPair.Value.Model().Key = model.Key Then

                GetModelViewInstanceGuids.Add(keyPair.Key)

            End If

        Next

    End Function

    ''' <summary>
    ''' Returns Nothing for an unregistered GUID; otherwise the model is read through the host's
    ''' view.
    ''' </summary>
    Public Function GetModelFromModelView(instanceGuid As Guid) As Model

        If Not _models.ContainsKey(instanceGuid) Then

            Return Nothing

        Else

            GetModelFromModelView = _models(instanceGuid).ModelView.Model

        End If

    End Function

    ''' <summary>
    ''' An unregistered GUID gives False rather than an exception.
    ''' </summary>
    Friend Function ModelViewBelongsToModel(guid As Guid, ByVal model As Model) As Boolean

        If Not _models.ContainsKey(guid) Then

            Return False

        Else

            Return _models(guid).Model().Key = model.Key

        End If

    End Function

    ''' <summary>
    ''' Returns Nothing for an unregistered instance GUID.
    ''' </summary>
    Public Function GetModelViewModule(guid As Guid) As Core.Runtime.IModelViewModule

        If _models.ContainsKey(guid) Then

            Return _models(guid).ModelViewModule()

        Else

            Return Nothing

        End If

    End Function

    ''' <summary>
    ''' Returns Nothing when the loader does not know the workspace GUID.
    ''' </summary>
    Public Function GetWorkspaceInfo(guid As Guid) As Loader.ModuleInfo

        If Not _moduleLoader.WorkspaceExists(guid) Then

            Return Nothing

        End If

        Return _moduleLoader.GetWorkspaceInfo(guid)

    End Function

#End Region

#Region "Misc"

    ''' <summary>
    ''' The customizer is created once in the constructor and is never replaced by this class.
    ''' </summary>
    Public ReadOnly Property ImageCustomizer As ImageCustomizer
        Get
            Return _imageCustomizer
        End Get
    End Property

#End Region

End Class

End Namespace
