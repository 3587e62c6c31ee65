Namespace Loader
  ''' <summary>
  ''' Information about Module
  ''' </summary>
  <DebuggerDisplay("Name = {Name}")> _
  Public Class ModuleInfo
    Inherits Core.Runtime.Loader.ModuleInfo

    Public Sub New(ByVal moduleInstance As Core.IModule, ByVal assemblyFileName As String, ByVal assemblyVersion As Core.Version)
      MyBase.New(moduleInstance, assemblyFileName, assemblyVersion)
    End Sub

    ''' <summary>
    ''' Check the type of Module
    ''' </summary>
    Public ReadOnly Property IsPalette As Boolean
      Get
        ' Matched by full name string, so renaming or moving the interface makes this false
        ' without a compile error.
        Return Me.Type.GetInterface("Belritro.Simplebim.Developer.Desktop.IPaletteModule") IsNot Nothing
      End Get
    End Property

    ''' <summary>
    ''' Check the type of Module
    ''' </summary>
    Public ReadOnly Property IsWorkspace As Boolean
      Get
        ' Independent of IsPalette, so a type implementing both interfaces reports true for both.
        Return Me.Type.GetInterface("Belritro.Simplebim.Developer.Desktop.Workspace.IWorkspaceModule") IsNot Nothing
      End Get
    End Property

  End Class

End Namespace
