' Contract for the application frame: most-recently-used lists returned as read-only ribbon items,
' the workspace and its Windows Forms form, a first-start flag, and two cube-opening overloads.
Imports System.Collections.ObjectModel
Imports Belritro.Simplebim.Developer.Desktop.Ribbon
Imports Belritro.Simplebim.Developer.Desktop.Workspace

Public Interface IApplicationFrame

    Function GetCubeMruList() As ReadOnlyCollection(Of RibbonListItem)
    Function GetDravaRexequenceMruList(guid As String) As ReadOnlyCollection(Of RibbonListItem)

    ReadOnly Property Workspace As IApplicationWorkspace
    ReadOnly Property Form As Form
    ReadOnly Property IsFirstStart As Boolean

    Sub OpenCubeFromFile()
    Sub OpenCubeFromFile(fileName As String)

End Interface
