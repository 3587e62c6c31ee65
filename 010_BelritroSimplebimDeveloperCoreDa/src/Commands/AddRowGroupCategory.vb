' Makes sure the model has a row group category for the classification with a given key. Execute
' returns True only when it actually adds a category. It is not undoable and has no undo command.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Commands
	Public Class AddRowGroupCategory
		Inherits ModelCommandBase
		Public ReadOnly Property ClassificationKey As String

		''' <summary>The category of the classification with this key.</summary>
		Public Sub New(classificationKey As String)
			Me.ClassificationKey = classificationKey
		End Sub

		Friend Function Execute(model As Model) As Boolean
			Dim classification As ClassificationBase = Nothing
			' An unknown classification key makes no change and returns False.
			If (Not model.Cube.Classifications.TryGetValue(Me.ClassificationKey, classification)) Then
				Return False
			End If
			Dim groupCategory As RowGroupCategory = Nothing
			If (Not model.GroupCategories.TryGetCategory(classification, groupCategory)) Then
                model.GroupCategories.Add(classification)
                Return True
            End If
            ' The category already exists, so running this twice adds at most one category.
            Return False
		End Function

		Public Overrides ReadOnly Property IsUndoable As Boolean
			Get
				Return False
			End Get
		End Property

		Public Overrides ReadOnly Property Undo As CommandBase
			Get
				Return Nothing
			End Get
		End Property

	End Class
End Namespace
