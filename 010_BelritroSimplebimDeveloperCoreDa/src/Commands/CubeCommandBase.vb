' Base for commands that act on the whole cube; subclasses supply undo details.
Namespace Commands
	Public MustInherit Class CubeCommandBase
		Inherits CommandBase

		Protected Sub New()
		End Sub

#Region "Properties"

		Public Overrides ReadOnly Property Level As CommandLevel
			Get
				' Fixed for every subclass.
				Return CommandLevel.Cube
			End Get
		End Property

#End Region

	End Class
End Namespace
