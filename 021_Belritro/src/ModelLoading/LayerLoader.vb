' Runs a cubifier over a model, then applies each layer module found for a list of GUIDs,
' reporting progress through a BackgroundWorker. When the cubifier or the current layer implements
' IWithProgressReporting, it is held in a WithEvents field. Its events then reach the handlers
' below, which forward messages and scaled step counts to the worker. A shared ProgressReporter
' turns step counts into progress values. Section-start events replace it, and the loop restores
' the overall reporter after each layer. Text-only messages are reported at _progressStep, which
' the shown code only sets to zero.
Imports System.ComponentModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Layers
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.Progress
Imports Belritro.simplebim.Developer.Core.Runtime
Imports Belritro.simplebim.Developer.Core.Runtime.Exchange
Imports Belritro.simplebim.Developer.Core
Imports Belritro.simplebim.Developer.Desktop.Frame

Namespace ModelLoading

    Friend Class LayerLoader

        ''' <summary>
        ''' Worker that receives every progress report; it is set by LoadLayers, so no handler can
        ''' report before LoadLayers has been called.
        ''' </summary>
        Dim _progress As BackgroundWorker
        Private WithEvents _cubifierReporter As IWithProgressReporting
        Private WithEvents _layerReporter As IWithProgressReporting
        ''' <summary>
        ''' Current scale for step counts: the loop's overall reporter, until a section-start event
        ''' swaps in a section-scoped one.
        ''' </summary>
        Dim _progressReporter As ProgressReporter
        Dim _cancelationPending As Boolean
        ''' <summary>
        ''' Progress value sent with text-only messages and "finished" notices; it stays zero in the
        ''' shown code.
        ''' </summary>
        Dim _progressStep As Integer

        Friend Sub New()
            Me._progressStep = 0
        End Sub

        Friend Sub LoadLayers(ByRef bw As BackgroundWorker, ByRef frame As DockFrame, ByRef model As Model, ByRef cubifier As ICubifierModule, ByRef guids As GuidCollection)

            Me._progress = bw
            Dim i As Integer = 0

            'hook the cubifier if possible in order to receive progress
            'messages when the cubifier is running.
            Dim cubifierAsReporter = TryCast(cubifier, IWithProgressReporting)
            If cubifierAsReporter IsNot Nothing Then
                Me._cubifierReporter = cubifierAsReporter
                Me._cancelationPending = True
            End If

            ' The cubifier runs to completion before any layer is applied, and its progress
            ' arrives through the _cubifierReporter handlers.
            cubifier.Cubify(model)

            'hook the loading with progress in order to receive progress
            'messages during loading
            Dim overallReporter As New ProgressReporter(guids.Count(), 60)
            Me._progressReporter = overallReporter

            For Each g In guids
                Dim layer = frame.ModuleLoader.GetLayer(g)
                If layer IsNot Nothing Then
                    Me.LoadLayer(layer, model)
                    ' A layer's section-start event may have replaced the shared reporter, so the
                    ' overall one is restored before the next GUID is counted.
                    Me._progressReporter = overallReporter
                End If
                ' This is counted even when no layer exists for the GUID, so overall progress
                ' still reaches the full GUID count.
                i += 1

                Me._progress.ReportProgress(overallReporter.GetProgressStep(i), String.Empty)

            Next

        End Sub

        Private Sub LoadLayer([model] As ILayerModule, layers As Model)

            ' Assigning a WithEvents field unhooks the previous object and hooks the new one;
            ' setting it to Nothing keeps an earlier layer's events from reaching these handlers.
            If TypeOf [model] Is IWithProgressReporting Then 'try to add a progress reporter ...
                Me._layerReporter = DirectCast([model], IWithProgressReporting)
            Else
                Me._layerReporter = Nothing
            End If

            ' Each layer is applied on its own through a one-item LayerStack onto the model passed
            ' as layers.
            Dim str As New LayerStack()

            str.Add([model])
            str.ApplyToOriginal(layers)

        End Sub

        Private Sub _layerReporter_ProgressInfoChanged(message As String) Handles _layerReporter.ProgressInfoChanged
            Me._progress.ReportProgress(Me._progressStep, message)
        End Sub

        Private Sub _layerReporter_ProgressSectionCompleted() Handles _layerReporter.ProgressSectionCompleted
            Me._progress.ReportProgress(Me._progressStep, "finished")
        End Sub

        Private Sub _layerReporter_ProgressSectionStarted(progressStart As Integer, progressLimit As Integer) Handles _layerReporter.ProgressSectionStarted
            ' Later step counts from this layer scale against this section.
            Me._progressReporter = New ProgressReporter(progressStart, progressLimit)
        End Sub

        ''' <summary>
        ''' Scaled by whichever reporter is current: the section reporter after a section start,
        ''' otherwise the overall reporter.
        ''' </summary>
        Private Sub _layerReporter_TaskStepsCompleted(tasksCompleted As Integer) Handles _layerReporter.TaskStepsCompleted
            Me._progress.ReportProgress(Me._progressReporter.GetProgressStep(tasksCompleted), String.Empty)
        End Sub

        Private Sub _cubifierReporter_ProgressInfoChanged(ByVal message As String) Handles _cubifierReporter.ProgressInfoChanged

            Me._progress.ReportProgress(Me._progressStep, message)

        End Sub

        Private Sub _cubifierReporter_ProgressSectionCompleted() Handles _cubifierReporter.ProgressSectionCompleted

            Me._progress.ReportProgress(Me._progressStep, "finished")

        End Sub

        Private Sub _cubifierReporter_ProgressSectionStarted(ByVal progressStart As Integer, ByVal progressLimit As Integer) Handles _cubifierReporter.ProgressSectionStarted

            ' LoadLayers replaces this with the overall reporter once Cubify returns, so it only
            ' scales the cubifier's own step counts.
            Me._progressReporter = New ProgressReporter(progressStart, progressLimit)

        End Sub

        Private Sub _cubifierReporter_TaskStepsCompleted(ByVal tasksCompleted As Integer) Handles _cubifierReporter.TaskStepsCompleted

            Me._progress.ReportProgress(Me._progressReporter.GetProgressStep(tasksCompleted), String.Empty)

        End Sub

    End Class
End Namespace
