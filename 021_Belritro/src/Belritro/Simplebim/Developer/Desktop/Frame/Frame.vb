' Declares the integer-backed enumerations used to pick a color scheme, ribbon group, ribbon
' context or built-in ribbon tool, plus an event argument type that hands an opened workspace
' module to its handlers.
Imports Belritro.Simplebim.Developer.Desktop.Workspace

Namespace Belritro.Simplebim.Developer.Desktop.Frame
Public Enum ColorScheme As Integer
    ''' <summary>
    ''' Default and Blue share the value 1, so they compare equal and converting the value back to a
    ''' name cannot tell them apart.
    ''' </summary>
    [Default] = 1
    Blue = 1
    Black = 2
    Silver = 3
    Simplebim = 4
End Enum

Public Enum BuiltInRibbonGroup
    [ModelView] = 1
    [Workspace] = 2
    [Developer] = 3
End Enum

Public Enum RibbonContext
    ''' <summary>
    ''' Base Simplebim Desktop Application Tools
    ''' </summary>
    BuiltInTool = 1
    ContextTool = 2
    ApplicationTool = 3
    Canvas = 4
    Palette = 5
    Cubifier = 6
    Layer = 7
    ModelView = 8
    Workspace = 9
    Decubifier = 10
    Tool = 11
End Enum

Public Enum BuiltInRibbonTool
    ImportModel = 1
    ''' <summary>
    ''' Value 2 has no name; casting it from Integer still succeeds but matches no tool.
    ''' </summary>
    OpenModelView = 3
    OpenWorkspace = 4
    ChangeCanvas = 5
    AddPalette = 6
    RuntimeStyling = 7
    ExportModel = 8
    OpenCube = 9
    SaveCube = 10
    SaveAsCube = 11
    CloseCube = 12
    NewModel = 13
    MruCube = 14
    MruCubifier = 15
    KeepWorkspace = 16
    MergeCube = 17
    ApplyBuiltInTemplate = 18
    RunScript = 19
    ModelFileInfo = 20
End Enum
End Namespace


Namespace Belritro.Simplebim.Developer.Desktop.Frame

Public Class WorkspaceOpenedEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' Only the constructor sets this field and nothing reassigns it, so handlers see exactly the
    ''' workspace passed at construction, even Nothing.
    ''' </summary>
    Private _workspace As IWorkspaceModule

    Public Sub New(workspace As IWorkspaceModule)
        _workspace = workspace
    End Sub

    Public ReadOnly Property Workspace As IWorkspaceModule
        Get
            Return _workspace
        End Get
    End Property

End Class

End Namespace
