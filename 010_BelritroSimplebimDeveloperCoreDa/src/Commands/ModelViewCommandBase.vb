' Base for commands on a model view. It derives straight from CommandBase, not the model base.
Namespace Commands
	Public MustInherit Class ModelViewCommandBase
		Inherits CommandBase

		Protected Sub New()
		End Sub

#Region "Properties"

		''' <summary>
		''' The view each subclass acts on.
		''' </summary>
		Public MustOverride ReadOnly Property ModelView As DataModelView.ModelView

		Public Overrides ReadOnly Property Level As CommandLevel
			Get
				Return CommandLevel.ModelView
			End Get
		End Property

#End Region

	End Class
End Namespace
