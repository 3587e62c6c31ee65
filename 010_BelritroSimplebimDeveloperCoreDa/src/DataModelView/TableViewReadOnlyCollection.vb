Namespace DataModelView

	'''<summary>Represents a read-only TableView collection.</summary>
	Public Class TableViewReadOnlyCollection
		Inherits ObjectModel.ReadOnlyCollection(Of TableView)
		Implements IEquatable(Of TableViewReadOnlyCollection), IEquatable(Of TableViewCollection)

		''' <summary>
		''' The collection wraps the given list rather than copying it, so later changes to that
		''' list show through here.
		''' </summary>
		Public Sub New(ByVal list As IList(Of TableView))
			MyBase.New(list)
		End Sub

#Region " Public members "

		''' <summary>Returns the first TableView in the collection.</summary>
		'''<remarks>If there are no TableViews, returns Nothing.</remarks>
		Public Overloads ReadOnly Property First() As TableView
			Get
				' An empty collection yields Nothing instead of throwing.
				If Me.Count = 0 Then Return Nothing
				Return Me.Item(0)
			End Get
		End Property

#Region " equality members "


		''' <summary>Returns True if the objects are equal.</summary>
		Public Overrides Function Equals(ByVal obj As Object) As Boolean
			' Only the two collection types can be equal; any other object, including Nothing,
			' gives False.
			If TypeOf obj Is TableViewCollection Then
				Return Me.Equals(DirectCast(obj, TableViewCollection))
			ElseIf TypeOf obj Is TableViewReadOnlyCollection Then
				Return Me.Equals(DirectCast(obj, TableViewReadOnlyCollection))
			Else
				Return False
			End If
		End Function

		''' <summary>Returns True if both lists contains the same items.</summary>
		''' <remarks>This is strongly typed to avoid boxing. Included since IEquatable(Of TableViewCollection) is implemented.</remarks>
		Public Overloads Function Equals(ByVal other As TableViewCollection) As Boolean _
			Implements IEquatable(Of TableViewCollection).Equals
			' Equal counts plus membership ignore order but not multiplicity: {A, A, B} and {A, B,
			' B} compare equal.
			If other Is Nothing Then Return False
			If other.Count <> Me.Count Then Return False
			For Each modelview In Me
				If Not other.Contains(modelview) Then Return False
			Next
			Return True
		End Function


		''' <summary>Returns True if both lists contains the same items.</summary>
		''' <remarks>This is strongly typed to avoid boxing. Included since IEquatable(Of TableViewReadOnlyCollection) is implemented.</remarks>
		Public Overloads Function Equals(ByVal other As TableViewReadOnlyCollection) As Boolean _
			Implements IEquatable(Of TableViewReadOnlyCollection).Equals
			' Same order-insensitive test as the TableViewCollection overload, with the same
			' result for duplicate items.
			If other Is Nothing Then Return False
			If other.Count <> Me.Count Then Return False
			For Each modelview In Me
				If Not other.Contains(modelview) Then Return False
			Next
			Return True
		End Function

#End Region


#End Region

	End Class

End Namespace
