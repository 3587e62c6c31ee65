' Provides the desktop frame's built-in entry points for opening, merging, saving and closing a
' cube and for creating models in it. Every open and merge overload forwards to
' RunLayeredCubeOperation, filling in String.Empty for an omitted file name or extension and
' Nothing for an omitted layer. The fourth argument is True only for merges, and the last is True
' only for the non-silent OpenCubeFromFile overloads. Save overloads forward to
' RunModelCollectionOperation the same way, passing Nothing when no ModelCollection is given.
' CloseCube and CreateNewModel read their state through the DockFrame stored by the constructor.
Option Explicit On
Option Strict On

Imports System.ComponentModel
Imports System.IO
Imports Belritro.simplebim.Developer.Core
Imports Belritro.simplebim.Developer.Core.Runtime.Exchange
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Layers

Namespace Belritro.simplebim.Developer.Desktop.Frame

Partial Public Class BuiltInFunctions

#Region "Fields"

    ' Reference to the parent object
    Private _hasUnsavedChanges As Boolean
    Private _cubeGuid As Guid
    Private _currentModelView As ModelView
    Private _importFilePath As String
    Private _defaultExtension As String
    Private _exportFile As FileInfo
    Private _cubeFileName As String
    Private _isOperationPending As Boolean
    Private _lastOpenedPath As String

#End Region

    ''' <summary>
    ''' Keeps the parent DockFrame in _dockFrame; CloseCube and CreateNewModel hand it to every
    ''' status, player and cube lookup they make.
    ''' </summary>
    Friend Sub New(ByVal parent As DockFrame)
        _dockFrame = parent
    End Sub

    ''' <summary>
    ''' With no file name, extension or layer given, every argument except Me and the two flags is
    ''' empty or Nothing. Passing True as the last argument is what separates these overloads from
    ''' the OpenCubeFromFileSilent family below.
    ''' </summary>
    Public Function OpenCubeFromFile() As OperationResultInfo
        Return RunLayeredCubeOperation(Me, String.Empty, String.Empty, False, Nothing, Nothing, True)
    End Function

    Public Function OpenCubeFromFile(ByVal cubeLayer As ICubeLayer) As OperationResultInfo
        Return RunLayeredCubeOperation(Me, String.Empty, String.Empty, False, cubeLayer, Nothing, True)
    End Function

    Public Function OpenCubeFromFile(ByVal fileName As String) As OperationResultInfo
        Return RunLayeredCubeOperation(Me, fileName, String.Empty, False, Nothing, Nothing, True)
    End Function

    Public Function OpenCubeFromFile(ByVal fileName As String, ByVal cubeLayer As ICubeLayer) As OperationResultInfo
        Return RunLayeredCubeOperation(Me, fileName, String.Empty, False, cubeLayer, Nothing, True)
    End Function

    Public Function OpenCubeFromFile(ByVal fileName As String, ByVal extensionOverride As String) As OperationResultInfo
        Return RunLayeredCubeOperation(Me, fileName, extensionOverride, False, Nothing, Nothing, True)
    End Function

    Public Function OpenCubeFromFile(ByVal fileName As String, ByVal extensionOverride As String, ByVal cubeLayer As ICubeLayer) As OperationResultInfo
        Return RunLayeredCubeOperation(Me, fileName, extensionOverride, False, cubeLayer, Nothing, True)
    End Function

    ''' <summary>
    ''' Identical to the matching OpenCubeFromFile overloads except that the last argument is False,
    ''' which is the only difference between the visible and silent open paths.
    ''' </summary>
    Public Function OpenCubeFromFileSilent(ByVal fileName As String) As OperationResultInfo
        Return RunLayeredCubeOperation(Me, fileName, String.Empty, False, Nothing, Nothing, False)
    End Function

    Public Function OpenCubeFromFileSilent(ByVal fileName As String, ByVal extensionOverride As String) As OperationResultInfo
        Return RunLayeredCubeOperation(Me, fileName, extensionOverride, False, Nothing, Nothing, False)
    End Function

    Public Function OpenCubeFromFileSilent(ByVal fileName As String, ByVal cubeLayer As ICubeLayer) As OperationResultInfo
        Return RunLayeredCubeOperation(Me, fileName, String.Empty, False, cubeLayer, Nothing, False)
    End Function

    Public Function OpenCubeFromFileSilent(ByVal fileName As String, ByVal extensionOverride As String, ByVal layer As ICubeLayer) As OperationResultInfo
        Return RunLayeredCubeOperation(Me, fileName, extensionOverride, False, layer, Nothing, False)
    End Function

    ''' <summary>
    ''' Merge overloads pass True as the fourth argument and, like the silent opens, False as the
    ''' last; none of these overloads offers a merge with True in that last position.
    ''' </summary>
    Public Function MergeCubeFromFile() As OperationResultInfo
        Return RunLayeredCubeOperation(Me, String.Empty, String.Empty, True, Nothing, Nothing, False)
    End Function

    Public Function MergeCubeFromFile(ByVal cubeLayer As ICubeLayer) As OperationResultInfo
        Return RunLayeredCubeOperation(Me, String.Empty, String.Empty, True, cubeLayer, Nothing, False)
    End Function

    Public Function MergeCubeFromFile(ByVal fileName As String) As OperationResultInfo
        Return RunLayeredCubeOperation(Me, fileName, String.Empty, True, Nothing, Nothing, False)
    End Function

    Public Function MergeCubeFromFile(ByVal fileName As String, ByVal layer As ICubeLayer) As OperationResultInfo
        Return RunLayeredCubeOperation(Me, fileName, String.Empty, True, layer, Nothing, False)
    End Function

    Public Function MergeCubeFromFile(ByVal fileName As String, ByVal extensionOverride As String) As OperationResultInfo
        Return RunLayeredCubeOperation(Me, fileName, extensionOverride, True, Nothing, Nothing, False)
    End Function

    Public Function MergeCubeFromFile(ByVal fileName As String, ByVal extensionOverride As String, ByVal cubeLayer As ICubeLayer) As OperationResultInfo
        Return RunLayeredCubeOperation(Me, fileName, extensionOverride, True, cubeLayer, Nothing, False)
    End Function

    ''' <summary>
    ''' Save overloads fix the third argument at False and pass Nothing for models when none is
    ''' supplied. The argument order differs from the open path: the extension comes fourth and the
    ''' collection last.
    ''' </summary>
    Public Function SaveCubeToFile() As OperationResultInfo
        Return RunModelCollectionOperation(Me, String.Empty, False, String.Empty, Nothing)
    End Function

    Public Function SaveCubeToFile(ByVal fileName As String) As OperationResultInfo
        Return RunModelCollectionOperation(Me, fileName, False, String.Empty, Nothing)
    End Function

    Public Function SaveCubeToFile(ByVal fileName As String, ByVal extensionOverride As String) As OperationResultInfo
        Return RunModelCollectionOperation(Me, fileName, False, extensionOverride, Nothing)
    End Function

    Public Function SaveCubeToFile(ByVal models As ModelCollection) As OperationResultInfo
        Return RunModelCollectionOperation(Me, String.Empty, False, String.Empty, models)
    End Function

    Public Function SaveCubeToFile(ByVal fileName As String, ByVal models As ModelCollection) As OperationResultInfo
        Return RunModelCollectionOperation(Me, fileName, False, String.Empty, models)
    End Function

    Public Function SaveCubeToFile(ByVal fileName As String, ByVal extensionOverride As String, ByVal models As ModelCollection) As OperationResultInfo
        Return RunModelCollectionOperation(Me, fileName, False, extensionOverride, models)
    End Function

    ''' <summary>
    ''' Closes the cube in the current application instance.
    ''' </summary>
    Public Sub CloseCube()

        ' When IsStateReady reports True for the frame status, a warning built from two resource
        ' strings is shown and nothing further happens.
        If IsStateReady(ReadDockFrameStatus(_dockFrame)) Then
            ShowWarningMessage(ResourceStrings.StringTable.GetString(8176), ResourceStrings.StringTable.GetString(8214), _dockFrame)
            Return
        End If

        ' The pending action runs only when HasPendingRequest is True; with no pending request
        ' CloseCube returns without doing anything.
        If HasPendingRequest(Me) Then
            RunPendingAction(Me)
        End If

    End Sub

    ''' <summary>
    ''' Creates a new model within the currently open cube
    ''' and returns the model if successful.
    ''' </summary>
    ''' <param name="name">The model name.</param>
    ''' <param name="modelViewGuid">The model view GUID, specified by the model's type.</param>
    ''' <returns>The newly created model or nothing if creation did not succeed.</returns>
    Public Function CreateNewModel(ByVal name As String, modelViewGuid As Guid) As Model
        ' Delegates to CreateNewModelWithLayer with no layer rather than to the three-argument
        ' overload, so edits to that overload's body do not reach this one.
        Return CreateNewModelWithLayer(Me, name, modelViewGuid, Nothing)
    End Function

    ''' <summary>
    ''' Creates a new model within the currently open cube
    ''' and returns the model if successful.
    ''' </summary>
    ''' <param name="name">The model name.</param>
    ''' <param name="modelViewGuid">The model view GUID, specified by the model's type.</param>
    ''' <param name="layer">
    ''' The layer that is applied to the new model. 
    ''' If nothing, no layer is applied.
    ''' </param>
    ''' <returns>The newly created model or nothing if creation did not succeed.</returns>
    Public Function CreateNewModel(ByVal name As String, modelViewGuid As Guid, layer As IModelLayer) As Model
        Dim key As ModelKey
        Dim theView As ModelView
        Dim newModel As Model

        ' Same status guard as CloseCube, with its own message strings; here the caller gets
        ' Nothing back.
        If IsStateReady(ReadDockFrameStatus(_dockFrame)) Then
            ShowWarningMessage(ResourceStrings.StringTable.GetString(8410), ResourceStrings.StringTable.GetString(8448), _dockFrame)
            Return Nothing
        End If

        ' As in CloseCube, the work needs a pending request; without one the method returns
        ' Nothing before touching the cube's models.
        If Not HasPendingRequest(Me) Then
            Return Nothing
        End If

        ' The active model, if there is one, is removed from the cube's model collection by its
        ' key before the new model is added, so the new model replaces it.
        If GetActiveModel(GetModelPlayer(_dockFrame)) IsNot Nothing Then
            key = GetModelKey(GetActiveModel(GetModelPlayer(_dockFrame)))
            RemoveCubeModel(GetCubeModels(GetCube(_dockFrame)), key)
        End If

        ' The model is added and named before any layer or view work, and this name is what is
        ' later written to the active model view.
        newModel = AddCubeModel(GetCubeModels(GetCube(_dockFrame)))
        SetModelName(newModel, name)

        ' A layer failure is caught and reported as an error message, but the method carries on.
        ' The model still gets its view and is returned, so a non-Nothing result does not prove
        ' the layer was applied.
        If layer IsNot Nothing Then
            ReportInformationMessage(ResourceStrings.StringTable.GetString(8668))
            Try
                ProcessModelLayer(layer, newModel)
                ReportInformationMessage(ResourceStrings.StringTable.GetString(8714))
            Catch ex As Exception
                ReportErrorMessage(ResourceStrings.StringTable.GetString(8764) & GetExceptionMessage(ex))
            End Try
        End If

        ' The view is built from modelViewGuid for the new model and activated before WriteToSink.
        ' GetActiveModelView is therefore read from the frame only after that activation.
        theView = AddModelViewToCube(GetCubePlayer(_dockFrame), modelViewGuid, newModel)
        ActivateModelViewObject(GetModelPlayer(_dockFrame), theView)
        WriteToSink(GetActiveModelView(_dockFrame), GetModelName(newModel))

        Return newModel
    End Function

    ''' <summary>
    ''' Creates a new side model within the currently open cube
    ''' and returns the model if successful.
    ''' </summary>
    ''' <param name="name">The model name.</param>
    ''' <returns>The newly created model or nothing if creation did not succeed.</returns>
    Public Function CreateNewSideModel(ByVal name As String) As Model
        ' Side models also go through a WithLayer helper with Nothing for the layer; unlike
        ' CreateNewModel, no model view GUID is taken.
        Return CreateNewSideModelWithLayer(Me, name, Nothing)
    End Function

End Class
End Namespace
