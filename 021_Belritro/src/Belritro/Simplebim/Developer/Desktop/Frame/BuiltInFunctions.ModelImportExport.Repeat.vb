' Creates side models in the frame's cube, imports model files through a sequence into a chosen
' model view, and hands exports to sequence helpers. Both import methods first save the frame's
' form text in _defaultExtension and set _isOperationPending. On failure they restore that text,
' clear _model and raise ModelFileImportCompleted with ErrorLoadingFromFile. Only the main import
' is guarded by the frame-status and pending-request checks.
Imports System.Drawing
Imports Infragistics.Win.Layout
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinTabControl
Imports System.Windows.Forms
Imports Infragistics.Win.UltraWinDock
Imports Belritro.simplebim.Desktop.Common
Imports Belritro.simplebim.Developer.Core.DataCube.Common
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Layers
Imports Belritro.simplebim.Developer.Core.Runtime.Exchange
Imports Belritro.simplebim.Developer.Core.Runtime.Filters
Imports Belritro.simplebim.Developer.Core.Runtime.Tables
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView

Namespace Belritro.simplebim.Developer.Desktop.Frame

	Partial Public Class BuiltInFunctions

		''' <summary>
		''' The dock frame whose status, form text and cube these methods read, and the owner of the
		''' dialogs they show.
		''' </summary>
		Private mFrame As DockFrame

		#Region "Functions"

		''' <summary>
		''' Creates and returns a new model in the cube.
		''' </summary>
		Public Function CreateNewSideModel(name As String, layer As IModelLayer) As Model

			' The model is added to the cube before any layer is processed, so if the layer fails
			' below, the model stays in the cube and is still returned.
			Dim newModel As Model = AddCubeModel(GetCubeModels(GetCube(mFrame)))
			SetModelName(newModel, name)

			If layer IsNot Nothing Then

				ReportInformationMessage("")

				Try
					ProcessModelLayer(layer, newModel)
					ReportInformationMessage("")
				Catch ex As Exception
					' A failure while processing the layer is only reported, with the exception
					' text appended, and is not rethrown.
					ReportErrorMessage("Model existiert nicht" & GetExceptionMessage(ex))
				End Try
			End If

			Return newModel

		End Function

		''' <summary>
		''' Import a model file with the specified Cubifier Sequence - applying all cubification options in the sequence
		''' </summary>
		Public Sub ImportModelFromFile(fileName As String, dravaRexequence As DravaRexequence, modelViewGuid As Guid)
			ImportModelFromFileWithSequence(Me, fileName, dravaRexequence, modelViewGuid, Nothing)
		End Sub

		''' <summary>
		''' Import a model file with the specified Cubifier Sequence
		''' </summary>
		Public Sub ImportModelFromFile(fileName As String, dravaRexequence As DravaRexequence, modelViewGuid As Guid, cubifierConfigurationOverride As ModuleConfiguration)

			' Two guards return before any state changes: a ready frame status shows a warning,
			' and a false HasPendingRequest returns silently.
			If IsStateReady(ReadDockFrameStatus(mFrame)) Then
				ShowWarningMessage("", "", mFrame)
				Return
			End If

			If Not HasPendingRequest(Me) Then
				Return
			End If

			' The saved text is what the failure paths restore, and the True pending flag travels
			' in their event args.
			_defaultExtension = GetFormText(mFrame)
			_isOperationPending = True

			' Check whether the sequence specifies its own model view
			Dim newModelViewGuid As Guid = GetModelViewGuid(dravaRexequence)
			Dim targetModelViewGuid As Guid
			' The sequence's model view wins unless it is Guid.Empty; for example, a sequence
			' whose view is Guid.Empty keeps the caller's modelViewGuid.
			If Not newModelViewGuid.Equals(Guid.Empty) Then
				targetModelViewGuid = GetModelViewGuid(dravaRexequence)
			Else
				targetModelViewGuid = modelViewGuid
			End If

			Try
				StartModelFileImport(Me, fileName, dravaRexequence, targetModelViewGuid, cubifierConfigurationOverride)
			Catch ex As OutOfMemoryException
				ShowErrorMessage("Kein Arbeitsspeicher verfügbar!", "", mFrame)

				' Cleanup restores the saved form text, drops _model and signals failure with no
				' model; the general catch repeats it.
				SetFormText(mFrame, _defaultExtension)
				_model = Nothing
				RaiseEvent ModelFileImportCompleted(Me, New ModelFileImportCompletedEventArgs(OperationResult.ErrorLoadingFromFile, Nothing, _isOperationPending))
			Catch ex As Exception
				Dim result As DialogResult = ShowYesNoQuestion("Fehler beim Importieren der Datei!", "" & GetExceptionMessage(ex) & ControlChars.CrLf & ControlChars.CrLf & "Wollen Sie regisstrieren?", mFrame)
				' Yes copies the exception message and stack trace to the clipboard; either answer
				' continues to the same cleanup.
				If result = DialogResult.Yes Then
					CopyTextToClipboard(GetExceptionMessage(ex) & "" & GetExceptionStackTrace(ex))
				End If

				SetFormText(mFrame, _defaultExtension)
				_model = Nothing
				RaiseEvent ModelFileImportCompleted(Me, New ModelFileImportCompletedEventArgs(OperationResult.ErrorLoadingFromFile, Nothing, _isOperationPending))
			End Try
		End Sub

		''' <summary>
		''' Import a model file as Sidemodel with the specified Cubifier Sequence
		''' </summary>
		''' <param name="dravaRexequence">The sequence to be used by the stage</param>
		Public Sub ImportSideModelFromFile(fileName As String, dravaRexequence As DravaRexequence)

			_defaultExtension = GetFormText(mFrame)
			' No status or pending-request checks run here, and the pending flag is False, so a
			' failure event raised below carries False.
			_isOperationPending = False

			Try

				ProcessDravaRexequence(Me, fileName, dravaRexequence)

			Catch ex As Exception
				Dim result As DialogResult = ShowYesNoQuestion("Fehler beim Importieren der Datei!", "" & GetExceptionMessage(ex) & ControlChars.CrLf & ControlChars.CrLf & "Wollen Sie registrieren?", mFrame)
				If result = DialogResult.Yes Then
					CopyTextToClipboard(GetExceptionMessage(ex) & "" & GetExceptionStackTrace(ex))
				End If

				SetFormText(mFrame, _defaultExtension)
				_model = Nothing
				RaiseEvent ModelFileImportCompleted(Me, New ModelFileImportCompletedEventArgs(OperationResult.ErrorLoadingFromFile, Nothing, _isOperationPending))
			End Try
		End Sub


		''' <summary>
		''' Export a model to a simplebim file
		''' </summary>
		''' <param name="modelView"></param>
		Public Function ExportModel(modelView As ModelView, dedravaRexequence As DedravaRexequence) As OperationResultInfo
			' Each export passes its arguments, with Me, to a sequence helper and returns that
			' helper's OperationResultInfo unchanged.
			Return CreateDedravaRexequence(Me, modelView, dedravaRexequence)
		End Function

		Public Function ExportModelToFile(modelView As ModelView, fileName As String, dedravaRexequence As DedravaRexequence) As OperationResultInfo
			Return StartModelFileExportWithSequence(Me, modelView, fileName, dedravaRexequence)
		End Function

		Public Sub ExportModelToFileAsync(modelView As ModelView, fileName As String, dedravaRexequence As DedravaRexequence)
			' Returns nothing, so unlike ExportModelToFile, no outcome comes back from this call.
			BeginModelFileExport(Me, modelView, fileName, dedravaRexequence)
		End Sub

		Private Sub RaiseModelFileImportCompleted(sender As BuiltInFunctions, e As ModelFileImportCompletedEventArgs)

			ReportInformationMessage("")
			RaiseEvent ModelFileImportCompleted(sender, e)

		End Sub

		Public Sub OpenWorkspace(guid As Guid)

			CheckModuleConfiguration(ReadDockFrameStatus(mFrame), guid, Nothing)

		End Sub

		Public Sub OpenStartupCanvas()
			ResetDockFrame(mFrame)
		End Sub

		#End Region

	End Class

End Namespace
