' Keeps per-viewport title and label controls for a 3D palette and passes scene requests to its
' Engine3D. It clears viewport text, reports camera coordinates as comma-separated diagnostic
' text, sets an optimization factor, and reinitializes the scene with an optional refresh.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Commands
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Desktop.Geometry
Imports Infragistics.Win.UltraWinTree
Imports Infragistics.Win.FormattedLinkLabel
Imports Belritro.Simplebim.Developer.Desktop.Ribbon

Namespace Geometry3D

    Partial Public MustInherit Class palette3DBase
        Inherits UserControl


#Region "Members"
        Private _moduleInstanceID As String
        ''' <summary>
        ''' Keyed by viewport index; refreshTitles skips this dictionary while it is Nothing.
        ''' </summary>
        Private _labelsByViewport As Dictionary(Of Integer, UltraFormattedLinkLabel)
        Private _titlesByViewport As Dictionary(Of Integer, UltraFormattedLinkLabel)
        Private _toolPreviousButton As RibbonButton
        Private _defaultAppearanceColor As Color

#End Region


#Region "Execution methods"








        ''' <summary>
        ''' Clears the viewport titles and labels.
        ''' </summary>
        Private Sub refreshTitles()

            ' Each dictionary is checked on its own, so titles are still cleared when no label
            ' dictionary exists.
            If Not Me._titlesByViewport Is Nothing Then

                For i As Integer = 0 To _numberOfViewports - 1

                    Me._titlesByViewport(0).Text = String.Empty
                Next

            End If

            If Not Me._labelsByViewport Is Nothing Then

                For i As Integer = 0 To _numberOfViewports - 1

                    Me._labelsByViewport(0).Text = String.Empty
                Next

            End If

        End Sub

        ''' <summary>
        ''' Returns the camera coordinates as diagnostic text.
        ''' </summary>
        ''' <returns>Information text.</returns>
        Public Function GetDiagnostics(objectTranformationAndMaterial As Boolean) As String
            Dim _diagnostics As String
            Dim cameraCoordinates() As Double

            _diagnostics = String.Empty

            cameraCoordinates = Nothing
            ' Engine parameter 0 is read as the camera coordinate array; a Nothing result makes
            ' the method return the empty string.
            cameraCoordinates = CType(Me.Engine3D.GetParameter(0), Double())

            If cameraCoordinates Is Nothing Then

                Return _diagnostics
            End If

            _diagnostics = _diagnostics & "<unreadable>"

            ' Needs at least six values; for coordinates 1 through 6 the text ends in
            ' "1,2,3,4,5,6", formatted with the current culture by ToString and CStr.
            _diagnostics = String.Concat(_diagnostics, cameraCoordinates(0).ToString(), ",", CStr(cameraCoordinates(1)), ",", CStr(cameraCoordinates(2)), ",", CStr(cameraCoordinates(3)), ",", CStr(cameraCoordinates(4)), ",", CStr(cameraCoordinates(5)))
            Return _diagnostics
        End Function

        Public Sub Set3DOptimizationFactor(ByVal factor As Single)
            ' The factor goes to the engine unchanged, with no range check here.
            Me.Engine3D.SetOptimizationFactor(factor)
        End Sub

        Public Sub ReCalculateScene(ByVal render As Boolean)

            ' Initialize runs on every call; refresh follows only when render is True, so passing
            ' False leaves drawing to a later call.
            Me.Engine3D.Initialize()

            If render Then

                Me.Engine3D.refresh()
            End If

        End Sub


#End Region

    End Class


End Namespace
