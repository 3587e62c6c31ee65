' Reports the Mixed column type with Single aggregation, as neither numeric nor reference. It adds
' no fields or unit handling to ColumnBase, so its only state is the identity, parent and key
' passed to the base constructor.
Namespace DataModel.Columns

	Public NotInheritable Class MixedColumn
		Inherits ColumnBase

		Friend Sub New(ByVal identity As Identification.IdentityBase, ByVal parent As TableColumnCollection, ByVal keyValue As Integer)
		    MyBase.New(identity, parent, keyValue)
		End Sub

		Public Overrides ReadOnly Property AggregationType() As AggregationType
			Get
				Return AggregationType.Single
			End Get
		End Property

		Public Overrides ReadOnly Property ColumnType() As ColumnType
			Get
				Return ColumnType.Mixed
			End Get
		End Property

		Friend Overrides ReadOnly Property ColumnTypeAsString() As String
			Get
				Return Belritro.Simplebim.Developer.Texts.EN_Column_Mixed_Ex
			End Get
		End Property

		''' <summary>
		''' Not numeric, unlike MeasureValueColumnBase, which returns True here.
		''' </summary>
		Public Overrides ReadOnly Property IsNumericColumn() As Boolean
			Get
				Return False
			End Get
		End Property

		Public Overrides ReadOnly Property IsReferenceColumn() As Boolean
			Get
				Return False
			End Get
		End Property

	End Class

End Namespace
