' Model-level base for commands that change model data. Subclasses name the model they work on,
' and the friend helpers let them turn stored rows back into the rows now current in a given
' model, through a RowTracker.
Imports Belritro.Simplebim.Developer.Framework.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Framework.DataCube.DataModel.SchemaManagement
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel


Namespace Commands
	Public MustInherit Class ModelDataCommandBase
		Inherits ModelCommandBase

#Region "Properties"

		Public MustOverride ReadOnly Property Model As Model

#End Region

#Region "Constructors"

		''' <summary>
		''' Protects the constructor from instantiation
		''' </summary>
		Protected Sub New()
		End Sub

#End Region

#Region "Methods"

		''' <summary>
		''' Null rows give null back; otherwise the tracker maps the whole collection to the given
		''' model's current rows, so mapper must be set.
		''' </summary>
		Friend Function MapRows(rows As Query.RowCollection, mapper As RowTracker, model As Model) As Query.RowCollection
			If rows Is Nothing Then
				Return Nothing
			End If
			Return mapper.GetCurrentRows(rows, model)
		End Function

		''' <summary>
		''' Single-row form of MapRows: a null row returns null without touching the tracker.
		''' </summary>
		Friend Function MapRow(row As Row, mapper As RowTracker, model As Model) As Row
			If row Is Nothing Then
				Return Nothing
			End If
			Return mapper.GetCurrentRow(row, model)
		End Function

#End Region

	End Class
End Namespace
