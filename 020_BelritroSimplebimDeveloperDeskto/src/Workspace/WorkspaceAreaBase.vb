Namespace Workspace

	''' <summary>
	''' Base for workspace areas; each one reports its screen location.
	''' </summary>
	Public MustInherit Class WorkspaceAreaBase : Inherits WorkspaceComponentBase

		Private _location As WorkspaceAreaLocation

		''' <summary>
		''' Gets Workspace Area location.
		''' </summary>
		Public ReadOnly Property Location As WorkspaceAreaLocation
			Get
				Return Me._location
			End Get
		End Property

	End Class

End Namespace
