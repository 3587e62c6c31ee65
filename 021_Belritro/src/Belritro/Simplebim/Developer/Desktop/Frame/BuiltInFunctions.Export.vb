' Exports a model view through a decubifier module found by the sequence's DecubifierGuid, either
' as a plain run or to an output file, and opens cube files into a layer. Both export paths look
' up the module and apply the sequence's stored configuration. They then force the frame's
' IsPreviewRequested flag to True around Decubify and restore it afterwards. Each returns an
' OperationResultInfo. The previousPreviewRequested field carries the saved flag between the start
' and end of each run.
Imports System.ComponentModel
Imports System.IO
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube.Layers
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.Progress
Imports Belritro.Simplebim.Developer.Core.Runtime.Exchange
Imports Belritro.Simplebim.Developer.Desktop.Common

Namespace Belritro.Simplebim.Developer.Desktop.Frame
Partial Public Class BuiltInFunctions

#Region " Private members "

    ''' <summary>
    ''' Saved IsPreviewRequested value, restored after an export on both the success and the failure
    ''' path; each export call overwrites it.
    ''' </summary>
    Dim previousPreviewRequested As Boolean

#End Region

#Region " Friend methods "

    ''' <summary>
    ''' Does nothing when the name is null or empty, or when no file exists either as given or under
    ''' the application's directory; errors while opening go to ReportError and are not rethrown.
    ''' </summary>
    Friend Sub OpenFileInModelView(fileName As String, layer As ICubeLayer)

        If String.IsNullOrEmpty(fileName) Then

            Exit Sub

        End If

        If Not New FileInfo(fileName).Exists Then

            If fileName.Substring(0, 1) <> "" Then

                fileName = "" & fileName

            End If

            ' A name not found as given is retried by appending it directly to the application
            ' directory path; no separator is added here.
            fileName = My.Application.Info.DirectoryPath & fileName

            If Not New FileInfo(fileName).Exists Then

                ' Nothing marks the file as unresolved, so the open below is skipped.
                fileName = Nothing

            End If

        End If

        If fileName IsNot Nothing Then

            Try

                Call OpenCubeFromFileSilent(fileName, layer)

            Catch ex As Exception

                ReportError(ex.Message)

            End Try

        End If

    End Sub

#End Region


#Region " Private methods "


    ''' <summary>
    ''' Returns Failed when no module matches the GUID, Success after Decubify completes, and an
    ''' exception-wrapping result, after showing its message, when the run throws.
    ''' </summary>
    Private Function DoExportModel(view As ModelView, sequence As DedravaRexequence) As OperationResultInfo

        Dim result As OperationResultInfo
        Dim decubifier As IDecubifierModule

        decubifier = _parentFrame.ModuleLoader.GetDecubifier(sequence.DecubifierGuid)

        If decubifier Is Nothing Then

            result = New OperationResultInfo(OperationResult.Failed)
            Return result

        End If

        If TypeOf decubifier Is IWithModuleConfiguration Then

            ' The sequence's stored settings override the module's own before the run.
            Call DirectCast(decubifier, IWithModuleConfiguration).Configuration.Override(sequence.DecubifierConfiguration)

        End If

        previousPreviewRequested = _parentFrame.IsPreviewRequested
        ' There is no Finally, so both the Try and the Catch branches restore this flag.
        _parentFrame.IsPreviewRequested = True

        Try

            Call decubifier.Decubify(view)

            ' This method starts no progress itself, so Done is called only if something else,
            ' such as the decubifier, left one running.
            If Belritro.Simplebim.Developer.Core.Application.Progress.IsRunning Then

                Call Belritro.Simplebim.Developer.Core.Application.Progress.Done()

            End If

            _parentFrame.IsPreviewRequested = previousPreviewRequested

            result = New OperationResultInfo(OperationResult.Success)

        Catch ex As Exception

            If Belritro.Simplebim.Developer.Core.Application.Progress.IsRunning Then

                Call Belritro.Simplebim.Developer.Core.Application.Progress.Done()

            End If

            _parentFrame.IsPreviewRequested = previousPreviewRequested

            Call MessageBox.Show(ex.Message)

            result = New OperationResultInfo(ex)

        End Try

        Return result

    End Function

    ''' <summary>
    ''' Like DoExportModel, but the module must also implement IFileDecubifierModule or the result
    ''' is Failed. The output path is given to the module before the run, and the UI is disabled
    ''' while it works.
    ''' </summary>
    Private Function DoExportModelToFile(view As ModelView, outputFileName As String, sequence As DedravaRexequence) As OperationResultInfo

        Dim result As OperationResultInfo
        Dim decubifier As IDecubifierModule
        Dim fileDecubifier As IFileDecubifierModule
        Dim defaultFileName As String
        Dim outputFileInfo As FileInfo

        decubifier = _parentFrame.ModuleLoader.GetDecubifier(sequence.DecubifierGuid)

        If decubifier Is Nothing Then

            result = New OperationResultInfo(OperationResult.Failed)
            Return result

        End If

        If Not TypeOf decubifier Is IFileDecubifierModule Then

            result = New OperationResultInfo(OperationResult.Failed)
            Return result

        End If

        If TypeOf decubifier Is IWithModuleConfiguration Then

            Call DirectCast(decubifier, IWithModuleConfiguration).Configuration.Override(sequence.DecubifierConfiguration)

        End If

        fileDecubifier = DirectCast(decubifier, IFileDecubifierModule)

        ' With no name supplied, a save dialog is pre-filled with the module's proposal from the
        ' model name. If that throws, the proposed name is shown and the dialog is retried empty.
        ' An empty answer returns Cancel before any frame state changes.
        If String.IsNullOrEmpty(outputFileName) Then

            defaultFileName = fileDecubifier.GetFileNameProposal(view.Model.Name)

            Try

                outputFileName = SaveFileDialogEx2(fileDecubifier.FileFilter, defaultFileName, fileDecubifier.DefaultFileExtension)

            Catch ex As Exception

                Call MessageBox.Show("Az elemzés eredménye kimeneti fájlnév:" & defaultFileName)
                outputFileName = SaveFileDialogEx2(fileDecubifier.FileFilter, String.Empty, fileDecubifier.DefaultFileExtension)

            End Try

            If outputFileName = String.Empty Then

                result = New OperationResultInfo(OperationResult.Cancel)
                Return result

            End If

            Call _parentFrame.Refresh()

        End If

        fileDecubifier.FileName = outputFileName

        previousPreviewRequested = _parentFrame.IsPreviewRequested
        _parentFrame.IsPreviewRequested = True

        outputFileInfo = New FileInfo(outputFileName)

        ' Progress is started here, so Done is called unconditionally in both branches below.
        Call Belritro.Simplebim.Developer.Core.Application.Progress.Start("Kimeneti fájl:" & outputFileInfo.Name, 0)
        Call _parentFrame.DisableUI()

        Try

            Call decubifier.Decubify(view)

            Call Belritro.Simplebim.Developer.Core.Application.Progress.Done()

            _parentFrame.IsPreviewRequested = previousPreviewRequested

            ' Only a successful export is recorded in the file record, under the sequence's
            ' MruName; the UI is re-enabled on both paths.
            Call _parentFrame.FileRecord.AddExport(outputFileName, sequence.MruName)
            Call _parentFrame.EnableUI()

            result = New OperationResultInfo(OperationResult.Success)

        Catch ex As Exception

            Call Belritro.Simplebim.Developer.Core.Application.Progress.Done()

            _parentFrame.IsPreviewRequested = previousPreviewRequested

            Call _parentFrame.EnableUI()
            Call MessageBox.Show(ex.Message)

            result = New OperationResultInfo(ex)

        End Try

        Return result

    End Function

#End Region

End Class
End Namespace
