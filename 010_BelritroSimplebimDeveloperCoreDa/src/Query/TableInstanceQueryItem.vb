' Represents a query condition bound to one specific Table object, serialized by that table's
' KeyValue and compared by reference.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace Query
	Partial Public NotInheritable Class TableInstanceQueryItem
		Inherits TableQueryItem
		Private m_Table As DataModel.Table

		Public Sub New(ByVal table As DataModel.Table)
			Me.m_Table = table
		End Sub

		Friend Overrides Sub AppendToStreamAsSubSection(ByVal section As StreamSectionWriter)
			Dim subSection As New StreamSectionWriter(42, section)
			subSection.WriteInt32(Me.m_Table.KeyValue)

			subSection.Close()
		End Sub

		Public ReadOnly Property Table() As Table
			Get
				Return Me.m_Table
			End Get
		End Property

		''' <summary>
		''' The model argument is not used, and the result is always a one-table collection holding
		''' the stored table.
		''' </summary>
		Public Overrides Function Tables(ByVal model As DataModel.Model) As TableReadOnlyCollection
			Return New TableCollection(Me.Table).AsReadOnly()
		End Function

		Friend Overrides Function EqualsInternal(ByVal other As QueryItemBase) As Boolean
			If TypeOf other Is TableInstanceQueryItem Then
				Dim otherItem As TableInstanceQueryItem = DirectCast(other, TableInstanceQueryItem)
				' Two items match only when they hold the same Table instance, not merely tables
				' with equal keys.
				Return Me.m_Table Is otherItem.m_Table
			Else
				Return False
			End If
		End Function

		Public Overrides Function Clone() As QueryItemBase
			' The clone shares the same Table instance, so it stays equal to this item under
			' EqualsInternal.
			Return New TableInstanceQueryItem(Me.m_Table)
		End Function
	End Class
End Namespace
