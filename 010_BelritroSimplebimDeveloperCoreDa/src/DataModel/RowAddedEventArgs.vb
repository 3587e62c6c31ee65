' Wraps a single row for event handlers. Only this assembly can construct it, and handlers read
' the row back through a read-only property.
Namespace DataModel
	Public Class RowAddedEventArgs
		Inherits EventArgs
		#Region "Fields"

		Private _row As Row
		#End Region
		#Region "Constructors"

		Friend Sub New(ByVal item As Row)
			MyBase.New
			Me._row = item
		End Sub
		#End Region
		#Region "Properties "

		Public ReadOnly Property Row As Row
			Get
				Return Me._row
			End Get
		End Property
		#End Region
	End Class
End Namespace
