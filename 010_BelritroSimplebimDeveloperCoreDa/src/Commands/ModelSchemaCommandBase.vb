' Model-level base for schema commands; adds nothing beyond its parent.
Namespace Commands
	Public MustInherit Class ModelSchemaCommandBase
		Inherits ModelCommandBase

		Protected Sub New()
		End Sub

	End Class
End Namespace
