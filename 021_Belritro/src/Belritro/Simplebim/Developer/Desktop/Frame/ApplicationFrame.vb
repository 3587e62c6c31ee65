' Wraps a DockFrame so the rest of the application can use it through IApplicationFrame; the
' members pass their work on to the frame, its Configuration or its BuiltInFunctions. The
' constructor only stores the frame. CreateworkSpace must run after it, since until then Workspace
' returns Nothing. The workspace is built from the frame's WorkspaceManager together with the
' frame itself.
Imports Belritro.Simplebim.Developer.Common
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.Definition.Exchange
Imports Belritro.Simplebim.Developer.Core.Progress
Imports Belritro.Simplebim.Developer.Core.Runtime.Exchange
Imports Belritro.Simplebim.Developer.Core.Runtime.DataCube.Blueprint
Imports Belritro.Simplebim.Developer.Core.Runtime.Provider
Imports Belritro.Simplebim.Developer.Desktop.Ribbon
Imports Belritro.Simplebim.Developer.Desktop.Workspace
Imports System.Collections.ObjectModel
Imports Belritro.Simplebim.Developer.Desktop.Frame.ApplicationFrame


Namespace Belritro.Simplebim.Developer.Desktop.Frame

    ''' <summary>
    ''' Implements the <see cref="IApplicationFrame" /> interface.
    ''' </summary>
    Public Class ApplicationFrame
        Implements IApplicationFrame

        ''' <summary>
        ''' The frame that the members delegate to, set once by the constructor.
        ''' </summary>
        Private _frame As DockFrame
        Private _workspace As IApplicationWorkspace

#Region "IApplicationFrame"

        ''' <inheritdoc />
        Public ReadOnly Property IsFirstStart As Boolean Implements IApplicationFrame.IsFirstStart
            Get
                Return _frame.Configuration.IsFirstStart
            End Get
        End Property

        ''' <inheritdoc />
        Public Function GetCubeMruList() As ReadOnlyCollection(Of RibbonListItem) _
            Implements IApplicationFrame.GetCubeMruList
            Return _frame.GetCubeMruList()
        End Function

        ''' <inheritdoc />
        Public Function GetDravaRexequenceMruList(ByVal guid As String) As _
            ReadOnlyCollection(Of RibbonListItem) Implements IApplicationFrame.GetDravaRexequenceMruList
            Return _frame.GetDravaRexequenceMruList(guid)
        End Function

        ''' <inheritdoc />
        Public Sub OpenCubeFromFile() Implements IApplicationFrame.OpenCubeFromFile
            ' Passes an empty file name to the same built-in routine that the overload below
            ' calls, so the two overloads differ only in the name supplied.
            _frame.BuiltInFunctions.OpenCubeFromFile(String.Empty)
        End Sub

        Public Sub OpenCubeFromFile(ByVal fileName As String) Implements IApplicationFrame.OpenCubeFromFile
            _frame.BuiltInFunctions.OpenCubeFromFile(fileName)
        End Sub

        Public ReadOnly Property Workspace As IApplicationWorkspace Implements IApplicationFrame.Workspace
            Get
                ' Returns Nothing if CreateworkSpace has not been called yet.
                Return _workspace
            End Get
        End Property

        Public ReadOnly Property Form As Form Implements IApplicationFrame.Form
            Get
                ' Returns the same DockFrame instance that the wrapper delegates to.
                Return _frame
            End Get
        End Property

#End Region

#Region "Constuctor"

        Friend Sub New(ByVal parent As DockFrame)
            _frame = parent
        End Sub

        Friend Sub CreateworkSpace()
            ' Calling this again replaces the previous workspace, and Workspace then returns only
            ' the new instance.
            Dim newWorkspace As ApplicationWorkspace = New ApplicationWorkspace(_frame.WorkspaceManager, _frame)
            _workspace = newWorkspace
        End Sub

#End Region

    End Class

End Namespace
