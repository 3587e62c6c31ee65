' Keyed collection of workspace modules, indexed by each module's Guid, so adding two modules with
' the same Guid fails.
Imports System.Collections.ObjectModel
Imports Belritro.Simplebim.Developer.Core

Namespace Workspace

	Public Class WorkspaceCollection : Inherits KeyedCollection(Of Guid, IWorkspaceModule)


		Protected Overrides Function GetKeyForItem(ByVal item As IWorkspaceModule) As Guid
			Return item.Guid
		End Function

		Public Sub New()
			MyBase.New()
		End Sub


	End Class

End Namespace
