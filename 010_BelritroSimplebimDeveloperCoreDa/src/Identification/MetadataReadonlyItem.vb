Namespace Identification
	''' <summary>
	''' Represents a read-only view of a single Metadata item. Metadata items are
	''' simple string key-value pairs.
	''' </summary>
	Public Class MetadataReadonlyItem

#Region "Fields"

		Private mySeed As Belritro.Simplebim.Developer.Core.DataCube.Identification.MetadataItem

#End Region

#Region "Constructors"

		''' <summary>
		''' Wraps the seed without copying it. Key, Value and ToString read it on each access, so a
		''' Nothing seed fails only when one of them is read.
		''' </summary>
		Public Sub New(ByVal seed As Belritro.Simplebim.Developer.Core.DataCube.Identification.MetadataItem)
			mySeed = seed
		End Sub

#End Region

#Region "Properties"

		Public ReadOnly Property Key() As String
			Get
				Return mySeed.Key
			End Get
		End Property

		Public ReadOnly Property Value() As String
			Get
				Return mySeed.Value
			End Get
		End Property

		Public Overrides Function ToString() As String
			Return mySeed.ToString
		End Function

#End Region

	End Class
End Namespace
