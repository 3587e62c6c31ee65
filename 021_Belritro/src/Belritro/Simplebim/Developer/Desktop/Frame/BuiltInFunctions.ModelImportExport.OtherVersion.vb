Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Layers
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Runtime.Exchange
Imports Belritro.Simplebim.Developer.Desktop.Common

' Members of BuiltInFunctions.ModelImportExport that nothing calls, built on names defined nowhere: kept out of the build (README).

Namespace Belritro.Simplebim.Developer.Desktop.Frame
Partial Public Class BuiltInFunctions

    ''' <summary>
    ''' Imports the sideModel without geometry from a file
    ''' </summary>
    ''' <param name="fileName">Path to a file to be imported to sideModelSet</param>
    ''' <param name="dravaRexequence">Represents the geometry file</param>
    Public Sub ImportSideModelFromFile(fileName As String, dravaRexequence As DravaRexequence)
        ' This overload passes no reference geometry model.
        ImportSideModelFromFile(fileName, Nothing, dravaRexequence)
    End Sub

    ''' <summary>
    ''' Imports the sideModel without geometry from a file
    ''' </summary>
    ''' <param name="fileName">Path to a file to be imported to sideModelSet.</param>
    ''' <param name="referenceGeometryModel">Model that contains reference geometry. If null the workspace's reference model will be used.</param>
    ''' <param name="dravaRexequence">Represents the geometry file to convert into a 3d model.</param>
    Public Sub ImportSideModelFromFile(fileName As String, referenceGeometryModel As DataModel.Model, dravaRexequence As DravaRexequence)
        'Reinitialize the model to be imported.
        _modelFileName = _parentFrame.WorkspacePathFileName
        ' The side-model import starts with the flag at False, unlike ImportModelFromFile, which
        ' starts it at True.
        _importSuccessfull = False

        'Try to import the model.
        Try
            Dim referenceGeometryModel3d As ReferenceGeometry3D = Nothing
            Dim referenceGeometryModel2d As ReferenceGeometry2D = Nothing

            ' The same model is passed as both the 3D and the 2D reference. When it is Nothing,
            ' both references stay Nothing.
            If Not referenceGeometryModel Is Nothing Then
                referenceGeometryModel3d = referenceGeometryModel
                referenceGeometryModel2d = referenceGeometryModel
            Else
                referenceGeometryModel2d = Nothing
            End If

            ImportGeometryIntoWorkspace(fileName, referenceGeometryModel3d, referenceGeometryModel2d, dravaRexequence)

        Catch ex As Exception
            'Handle errors.
            If SystemSupportDialogs.ShowMessageBox(My.Resources.LogErrorQuestion, My.Resources.ImportErrorMessage & GetBareExceptionMessage(ex) & vbCrLf, _parentFrame) = System.Windows.Forms.DialogResult.Yes Then
                LogToFile("Exception message: " & GetBareExceptionMessage(ex) & vbCrLf & ex.StackTrace)
            End If

            _parentFrame.WorkspacePathFileName = _modelFileName

            'workspace is no longer an import host
            _modelToBeImported = Nothing

            ''No Model associated
            RaiseEvent ModelFileImportCompleted(Me, New ModelFileImportCompletedEventArgs(OperationResult.Fail, Nothing, _importSuccessfull))
        End Try
    End Sub

    ''' <summary>
    ''' Exports the model a file with the given name.
    ''' </summary>
    ''' <param name="modelView">The model view object to be exported.</param>
    ''' <param name="fileName">The file name.</param>
    ''' <param name="dedravaRexequence">The decubifier sequence to be used in the export.</param>
    Public Sub ExportModelToFileAsync(modelView As DataModelView.ModelView, fileName As String, dedravaRexequence As DedravaRexequence)

        StartModelFileExport(modelView, fileName, dedravaRexequence)

    End Sub

End Class
End Namespace
