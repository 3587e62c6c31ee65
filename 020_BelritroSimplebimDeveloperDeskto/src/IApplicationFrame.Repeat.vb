' Contract for an application host: a first-start flag, recent-item ribbon lists, opening cubes
' from a file with or without a name, and access to its workspace and form.
Imports System.Collections.ObjectModel
Imports System.Reflection
Imports Belritro.simplebim.Developer.Desktop.Ribbon

<ObfuscationAttribute(Feature:="namespace", Exclude:=True, ApplyToMembers:=True)>
Public Interface IApplicationFrame

    ReadOnly Property IsFirstStart As Boolean

    Function GetCubeMruList() As ReadOnlyCollection(Of RibbonListItem)
    ''' <summary>
    ''' Unlike the cube list, this recent list is keyed by a guid passed as a string.
    ''' </summary>
    Function GetDravaRexequenceMruList(guid As String) As ReadOnlyCollection(Of RibbonListItem)

    Sub OpenCubeFromFile()
    Sub OpenCubeFromFile(fileName As String)

    ReadOnly Property Workspace As Global.Belritro.simplebim.Developer.Desktop.Workspace.IApplicationWorkspace
    ReadOnly Property Form As Form

End Interface
