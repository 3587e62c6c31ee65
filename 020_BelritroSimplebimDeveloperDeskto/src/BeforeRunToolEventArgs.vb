' Carries the module about to run and whether that run is undoable; Cancel is the only settable
' member and starts False.
Imports Belritro.Simplebim.Developer.Core.Runtime.Loader

Public Class BeforeRunToolEventArgs
#Region "Properties"
  Public Property Cancel() As Boolean
  Public ReadOnly Property ModuleInfo() As ModuleInfo
  Public ReadOnly Property IsUndoable() As Boolean
#End Region

#Region "Initialization"
  Friend Sub New(moduleInfo As ModuleInfo, ByVal isUndoable As Boolean)
    Me.ModuleInfo = moduleInfo
    Me.IsUndoable = isUndoable
  End Sub
#End Region
End Class
