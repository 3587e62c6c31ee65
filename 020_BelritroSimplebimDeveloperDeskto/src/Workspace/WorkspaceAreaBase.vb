' Base for workspace areas that passes extents to the component base and keeps a location fixed at
' construction; the parameterless constructor leaves location at its enum default.
Namespace Workspace

	Public MustInherit Class WorkspaceAreaBase : Inherits WorkspaceComponentBase

		Private _location As WorkspaceAreaLocation

		Protected Sub New()
		End Sub

		Protected Sub New(ByVal extents As WorkspaceComponentExtents, ByVal location As WorkspaceAreaLocation)
			MyBase.New(extents)
			Me._location = location
		End Sub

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
