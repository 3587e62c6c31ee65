' Provides the frame's built-in cube commands: opening, merging and saving a cube file, closing
' the current cube, and creating a model. Each public open, silent-open and merge overload
' forwards to OpenCubeFromFileInternal with a fixed argument pattern, in which an empty string
' stands for an absent file name or extension override and Nothing stands for an absent layer. The
' save overloads forward the same way to SaveCubeToFileInternal. The private fields hold
' per-document state that the partial class shares, including three background workers for import,
' export and cube opening.
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Layers
Imports Belritro.Simplebim.Developer.Core.Runtime.Exchange
Imports Belritro.Simplebim.Developer.Desktop.Common
Imports System.ComponentModel
Imports System.IO

Namespace Belritro.Simplebim.Developer.Desktop.Frame
    ''' <summary>
    ''' Beépített eljárások osztálya
    ''' </summary>
    Partial Public Class BuiltInFunctions
#Region " PRIVATE VARIABLES "
        '=== [Member variables] ===================================================================================================
        Private _parentFrame As DockFrame                               ' Az alkalmazás-ablak
        '=== [Document-level variables] ===========================================================================================
        Private _cubeOpenState As Boolean                   ' Nyitott kocka státusza
        Private _workspaceId As Guid                        ' Az alaptértékkészlet azonosítója
        Private _dataModel As DataModel.Model                           ' Kérdéses modell
        Private _modelView As DataModelView.ModelView                   ' Az aktív nézet
        Private _sequence As DravaRexequence                           ' Kockava-építő lépésregisztriálása
        Private _cubifierModule As ICubifierModule                        ' Fájl beolvasó modul
        Private _tempFileCubifierModule As ITempFileCubifierModule                   ' Fájl beolvasó modul
        Private _decubifierModule As IDecubifierModule                        ' Fájlrögzítő modul
        Private _filter As String                           ' Az aktuális szűrő
        Private _fileName As String                         ' Kérdéses fájl neve
        Private _modelFileName As String                    ' Kérdéses modellfájl neve
        Private _cubeFile As FileInfo                       ' Kockafájl bejegyzése
        Private layerTempName As String
        ''' <summary>
        ''' WithEvents lets Handles clauses bind to this worker's events, and assigning a new
        ''' BackgroundWorker to the field moves those bindings to the new instance.
        ''' </summary>
        Private WithEvents _importWorker As BackgroundWorker          ' Importálás háttérszála
        Private WithEvents _exportWorker As BackgroundWorker          ' Exportálás háttérszála
        Private WithEvents _openWorker As BackgroundWorker            ' Kockanyitás háttérszála
        Private _mergeCube As Boolean
        Private _parameters As String                       ' Funkciók paraméterei
#End Region

#Region " CONSTRUCTOR "
        ''' <summary>
        ''' Friend limits construction to this assembly, and the stored frame becomes the owner
        ''' window for warnings such as the one in CloseCube.
        ''' </summary>
        Friend Sub New(parent As DockFrame)
            _parentFrame = parent
        End Sub
#End Region

#Region " EVENTS "
        Public Event CubeOpenCompleted As CubeOpenCompletedEventHandler
#End Region

#Region " PUBLIC METHODS "
        ''' <summary>
        ''' All six plain open overloads pass False as the merge flag and True as the last flag,
        ''' filling any argument the caller omits with an empty string or Nothing.
        ''' </summary>
        Public Function OpenCubeFromFile() As OperationResultInfo
            Return OpenCubeFromFileInternal(String.Empty, String.Empty, False, Nothing, Nothing, True)
        End Function

        Public Function OpenCubeFromFile(cubeLayer As ICubeLayer) As OperationResultInfo
            Return OpenCubeFromFileInternal(String.Empty, String.Empty, False, cubeLayer, Nothing, True)
        End Function

        Public Function OpenCubeFromFile(fileName As String) As OperationResultInfo
            Return OpenCubeFromFileInternal(fileName, String.Empty, False, Nothing, Nothing, True)
        End Function

        Public Function OpenCubeFromFile(fileName As String, cubeLayer As ICubeLayer) As OperationResultInfo
            Return OpenCubeFromFileInternal(fileName, String.Empty, False, cubeLayer, Nothing, True)
        End Function

        ''' <summary>
        ''' The extension override is passed through unchanged as the second argument, so an empty
        ''' override behaves exactly like the single-argument fileName overload.
        ''' </summary>
        Public Function OpenCubeFromFile(fileName As String, extensionOverride As String) As OperationResultInfo
            Return OpenCubeFromFileInternal(fileName, extensionOverride, False, Nothing, Nothing, True)
        End Function

        Public Function OpenCubeFromFile(fileName As String, extensionOverride As String, cubeLayer As ICubeLayer) As OperationResultInfo
            Return OpenCubeFromFileInternal(fileName, extensionOverride, False, cubeLayer, Nothing, True)
        End Function

        ''' <summary>
        ''' The silent overloads match the plain open overloads argument for argument, except that
        ''' the last flag is False.
        ''' </summary>
        Public Function OpenCubeFromFileSilent(fileName As String) As OperationResultInfo
            Return OpenCubeFromFileInternal(fileName, String.Empty, False, Nothing, Nothing, False)
        End Function

        Public Function OpenCubeFromFileSilent(fileName As String, extensionOverride As String) As OperationResultInfo
            Return OpenCubeFromFileInternal(fileName, extensionOverride, False, Nothing, Nothing, False)
        End Function

        Public Function OpenCubeFromFileSilent(fileName As String, cubeLayer As ICubeLayer) As OperationResultInfo
            Return OpenCubeFromFileInternal(fileName, String.Empty, False, cubeLayer, Nothing, False)
        End Function

        ''' <summary>
        ''' The layer argument lands in the same position that cubeLayer takes in the other
        ''' overloads, despite the different parameter name.
        ''' </summary>
        Public Function OpenCubeFromFileSilent(fileName As String, extensionOverride As String, layer As ICubeLayer) As OperationResultInfo
            Return OpenCubeFromFileInternal(fileName, extensionOverride, False, layer, Nothing, False)
        End Function

        ''' <summary>
        ''' The merge overloads pass True as the third argument and False as the last, so
        ''' MergeCubeFromFile("a.cube") differs from OpenCubeFromFileSilent("a.cube") only in the
        ''' merge flag.
        ''' </summary>
        Public Function MergeCubeFromFile() As OperationResultInfo
            Return OpenCubeFromFileInternal(String.Empty, String.Empty, True, Nothing, Nothing, False)
        End Function

        Public Function MergeCubeFromFile(cubeLayer As ICubeLayer) As OperationResultInfo
            Return OpenCubeFromFileInternal(String.Empty, String.Empty, True, cubeLayer, Nothing, False)
        End Function

        Public Function MergeCubeFromFile(fileName As String) As OperationResultInfo
            Return OpenCubeFromFileInternal(fileName, String.Empty, True, Nothing, Nothing, False)
        End Function

        Public Function MergeCubeFromFile(fileName As String, layer As ICubeLayer) As OperationResultInfo
            Return OpenCubeFromFileInternal(fileName, String.Empty, True, layer, Nothing, False)
        End Function

        Public Function MergeCubeFromFile(fileName As String, extensionOverride As String) As OperationResultInfo
            Return OpenCubeFromFileInternal(fileName, extensionOverride, True, Nothing, Nothing, False)
        End Function

        Public Function MergeCubeFromFile(fileName As String, extensionOverride As String, cubeLayer As ICubeLayer) As OperationResultInfo
            Return OpenCubeFromFileInternal(fileName, extensionOverride, True, cubeLayer, Nothing, False)
        End Function

        ''' <summary>
        ''' Every save overload passes False as the second argument, and omitted parts become an
        ''' empty file name, an empty extension override or Nothing for the model collection.
        ''' </summary>
        Public Function SaveCubeToFile() As OperationResultInfo
            Return SaveCubeToFileInternal(String.Empty, False, String.Empty, Nothing)
        End Function

        Public Function SaveCubeToFile(fileName As String) As OperationResultInfo
            Return SaveCubeToFileInternal(fileName, False, String.Empty, Nothing)
        End Function

        Public Function SaveCubeToFile(fileName As String, extensionOverride As String) As OperationResultInfo
            Return SaveCubeToFileInternal(fileName, False, extensionOverride, Nothing)
        End Function

        ''' <summary>
        ''' The model collection always travels as the fourth argument, whether or not a file name
        ''' or extension override is also given.
        ''' </summary>
        Public Function SaveCubeToFile(models As ModelCollection) As OperationResultInfo
            Return SaveCubeToFileInternal(String.Empty, False, String.Empty, models)
        End Function

        Public Function SaveCubeToFile(fileName As String, models As ModelCollection) As OperationResultInfo
            Return SaveCubeToFileInternal(fileName, False, String.Empty, models)
        End Function

        Public Function SaveCubeToFile(fileName As String, extensionOverride As String, models As ModelCollection) As OperationResultInfo
            Return SaveCubeToFileInternal(fileName, False, extensionOverride, models)
        End Function

        ''' <summary>
        ''' Az aktuális kocka bezárása
        ''' </summary>
        Public Sub CloseCube()
            ' While a progress operation is running, the method warns the user, with the parent
            ' frame as owner, and returns without saving or resetting, so an active operation
            ' never loses its cube.
            If Belritro.Simplebim.Developer.Core.Application.Progress.IsRunning Then
                Messages.ShowWarning(My.Resources.OperationInProgressCaption, My.Resources.OperationInProgressText, _parentFrame)
                Return
            End If
            ' ResetCube runs only when SaveModifiedCube returns True. On False the open cube and
            ' its document-level state are left as they were.
            If SaveModifiedCube() Then
                ResetCube()
            End If
        End Sub

        ''' <summary>
        ''' Casting Nothing to IModelLayer steers overload resolution to the three-argument
        ''' CreateNewModel that takes an IModelLayer, and that overload receives no layer.
        ''' </summary>
        Public Function CreateNewModel(name As String, modelViewGuid As Guid) As DataModel.Model
            Return CreateNewModel(name, modelViewGuid, DirectCast(Nothing, IModelLayer))
        End Function
#End Region
    End Class
End Namespace
