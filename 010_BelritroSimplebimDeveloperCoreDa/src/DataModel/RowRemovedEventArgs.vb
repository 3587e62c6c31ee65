' Wraps a ReferenceValue for event handlers in place of the row object. Only this assembly can
' construct it, and handlers read the reference back through RowReference.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues

Namespace DataModel
	Public Class RowRemovedEventArgs
		Inherits EventArgs
		#Region "Fields"

		Private _rowRef As ReferenceValue
		#End Region
		#Region "Constructors"

		Friend Sub New(ByVal rowRef As ReferenceValue)
			MyBase.New
			Me._rowRef = rowRef
		End Sub
		#End Region
		#Region "Properties "

		Public ReadOnly Property RowReference As ReferenceValue
			Get
				Return Me._rowRef
			End Get
		End Property
		#End Region
	End Class
End Namespace
