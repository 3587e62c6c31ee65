' Gives callers a read-only view of a writable metadata collection of string key-value items.
' Items and the key indexer wrap each source item in a new read-only wrapper. Contains,
' TryGetValue and Count pass their work to the wrapped collection.
Namespace Identification
	''' <summary>
	''' Represents a read-only view of a container that can contain one or more Metadata items. Metadata items are
	''' simple string key-value pairs.
	''' </summary>
	Public Class MetadataReadonlyCollection

#Region "Fields"

		Private mySeed As Belritro.Simplebim.Developer.Core.DataCube.Identification.MetadataCollection

#End Region

#Region "Constructors"

		Friend Sub New(ByVal seed As Belritro.Simplebim.Developer.Core.DataCube.Identification.MetadataCollection)
			mySeed = seed
		End Sub

#End Region

#Region "Properties"

		Public ReadOnly Property Items() As System.Collections.ObjectModel.ReadOnlyCollection(Of MetadataReadonlyItem)
			Get
				' Each read builds a new list and new wrappers, so a loop that reads Items many
				' times should store the result first.
				Dim mdlist = New List(Of MetadataReadonlyItem)
				For Each Metadata As Belritro.Simplebim.Developer.Core.DataCube.Identification.MetadataItem In mySeed.Items
					Dim ro As New MetadataReadonlyItem(Metadata)
					mdlist.Add(ro)
				Next
				Return mdlist.AsReadOnly
			End Get
		End Property

		Default Public ReadOnly Property Item(ByVal Key As String) As MetadataReadonlyItem
			Get
				' Scans in order and returns the first item whose key equals the given one under
				' VB string comparison, or Nothing when none matches.
				For Each Metadata As Belritro.Simplebim.Developer.Core.DataCube.Identification.MetadataItem In mySeed.Items
					If Metadata.Key = Key Then
						Return New MetadataReadonlyItem(Metadata)
					End If
				Next
				Return Nothing
			End Get
		End Property

		Public ReadOnly Property Contains(ByVal key As String) As Boolean
			Get
				Return (mySeed(key) IsNot Nothing)
			End Get
		End Property

		Public Function TryGetValue(ByVal key As String, ByRef value As String) As Boolean
			Dim rv As Boolean = False
			Dim mdi As Belritro.Simplebim.Developer.Core.DataCube.Identification.MetadataItem = Nothing

			' The output is set to an empty string first, so a miss still leaves it with a defined
			' value.
			value = String.Empty
			mdi = mySeed(key)
			If Not mdi Is Nothing Then
				value = mdi.Value
				rv = True
			End If

			Return rv
		End Function

		Public ReadOnly Property Count() As Integer
			Get
				Return mySeed.Count
			End Get
		End Property

#End Region

	End Class
End Namespace
