' Base for commands that act on a model, fixing their level to Model for all subclasses.
Namespace Commands
	Public MustInherit Class ModelCommandBase
		Inherits CommandBase


		Protected Sub New()
		End Sub

#Region "Properties"

		Public Overrides ReadOnly Property Level As CommandLevel
			Get
				Return CommandLevel.Model
			End Get
		End Property

#End Region

	End Class
End Namespace
