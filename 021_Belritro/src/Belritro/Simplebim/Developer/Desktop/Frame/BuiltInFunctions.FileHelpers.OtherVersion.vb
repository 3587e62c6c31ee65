' Tears down the state a cubify or decubify run leaves behind and forces the main window to lay
' itself out again. ReleaseResourcesCubify clears the per-run fields and disposes the temporary
' cubifier module. It also unloads any loaded cube, hands the working directory back to the frame
' and empties the model tree. ReleaseResourcesDecubify does a lighter teardown and then refreshes
' the tools. ResetFrameLayout resets the docking layout and then calls RefreshWindowState, which
' bounces the window state to force a redraw.
Imports System.IO
Imports System.IO.Compression
Imports System.Globalization
Imports Belritro.Lorrevan.Developer.Desktop.Common

' Members of BuiltInFunctions that nothing calls, built on names defined nowhere: kept out of the build (README).

Namespace Belritro.Simplebim.Developer.Desktop.Frame
Partial Public Class BuiltInFunctions

        ''' <summary>
        ''' These fields hold the state of one cubify run, and ReleaseResourcesCubify puts them back
        ''' to empty values between runs.
        ''' </summary>
        Private _currentCubeID As Guid
        Private _currentModel As Core.DataCube.DataModel.Model
        Private _currentView As Core.DataCube.DataModelView.ModelView
        Private _currentOperation As Core.Runtime.Exchange.DravaRexequence
        Private _currentCubifierModule As Core.Runtime.Exchange.ICubifierModule
        Private _currentTempCubifierModule As Core.Runtime.Exchange.ITempFileCubifierModule
        Private _currentDecubifierModule As Core.Runtime.Exchange.IDecubifierModule
        Private _currentFile As String
        Private _currentFileDirectory As String
        Private _currentCubeName As String

        Private Sub ReleaseResourcesCubify()
            _currentOperation = Nothing
            _currentCubifierModule = Nothing
            _currentCubeID = Guid.Empty
            _currentFile = String.Empty
            _currentCubeName = String.Empty
            _currentModel = Nothing
            ' The temporary module is disposed before its field is cleared, because once the
            ' reference is dropped nothing here could dispose it any more.
            If Not _currentTempCubifierModule Is Nothing Then
                _currentTempCubifierModule.Dispose()
            End If
            _currentTempCubifierModule = Nothing

            If _parentFrame.CubeManager.HasCube Then
                _parentFrame.CubeManager.UnloadCube()
            End If
            ' _currentFileDirectory is read here, before it is cleared on the next line, so the
            ' frame keeps the last used directory for the next file dialog.
            _parentFrame.LastFileDirectory = _currentFileDirectory
            _currentFileDirectory = String.Empty
            _parentFrame.ModelTree.Nodes.Clear()
            ' The collection runs after every reference to the model and cube has been dropped, so
            ' their memory can be reclaimed now rather than later.
            GC.Collect()
        End Sub

        Private Sub ReleaseResourcesDecubify()
            _currentDecubifierModule = Nothing
            _currentView = Nothing
            If _parentFrame.CubeManager.HasCube Then
                _parentFrame.CubeManager.UnloadCube()
            End If
            _parentFrame.RefreshTools()
        End Sub



        Private Sub ResetFrameLayout()
            _parentFrame.DockManager.ResetLayout()
            _parentFrame.menuPrincipal.Refresh()
            RefreshWindowState()
        End Sub

        Private Sub RefreshWindowState()
            ' The window goes to the other state and back, with a repaint after each step, so it
            ' redraws at both sizes. For example, Maximized goes to Normal and then back to
            ' Maximized. A minimized window is left alone.
            Select Case _parentFrame.WindowState
                Case FormWindowState.Maximized
                    _parentFrame.WindowState = FormWindowState.Normal
                    _parentFrame.Refresh()
                    _parentFrame.WindowState = FormWindowState.Maximized
                    _parentFrame.Refresh()
                Case FormWindowState.Normal
                    _parentFrame.WindowState = FormWindowState.Maximized
                    _parentFrame.Refresh()
                    _parentFrame.WindowState = FormWindowState.Normal
                    _parentFrame.Refresh()
                Case FormWindowState.Minimized
            End Select
        End Sub

End Class
End Namespace
