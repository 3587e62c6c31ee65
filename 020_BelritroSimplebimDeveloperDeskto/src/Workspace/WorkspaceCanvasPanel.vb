' Holds one canvas's identity, configuration, settings, index and optional global name. Both
' constructors create a fresh, empty module configuration, so CanvasConfiguration is never
' Nothing, while settings start as Nothing until assigned. The index changes only through the
' assembly-internal UpdateCanvasIndex.
Imports Belritro.Simplebim.Developer.Workspace
Imports Belritro.Simplebim.Developer.Core.Settings


Namespace Workspace

	''' <summary>
	''' The CANVAS panel abstraction.
	''' </summary>
	Public Class WorkspaceCanvasPanel

		' INTERNAL VALUES

#Region "Internal: Instance values"

		Private _canvasGuid As Guid
		Private _canvasConfig As Belritro.Simplebim.Developer.Core.ModuleConfiguration
		Private _canvasSettings As StandaloneSettings
		''' <summary>
		''' Zero until UpdateCanvasIndex sets it; read back through Index.
		''' </summary>
		Private _index As Integer
		''' <summary>
		''' Left Nothing by the single-argument constructor, which HasGlobalName reports as having
		''' no global name.
		''' </summary>
		Private _globalName As String

#End Region


		' GENERIC METHODS

#Region "Public: Instance constructors"

		Public Sub New(ByVal canvasGuid As Guid)

			Me._canvasGuid = canvasGuid
			Me._canvasConfig = New Belritro.Simplebim.Developer.Core.ModuleConfiguration

		End Sub

		Public Sub New(ByVal canvasGuid As Guid, ByVal globalName As String)

			Me._canvasGuid = canvasGuid
			Me._globalName = globalName
			Me._canvasConfig = New Belritro.Simplebim.Developer.Core.ModuleConfiguration

		End Sub

#End Region

		''' <summary>
		''' Updates workspace panel index.
		''' </summary>
		''' <param name="index">Index (new)</param>
		Friend Sub UpdateCanvasIndex(ByVal index As Integer)
			Me._index = index
		End Sub

		Public ReadOnly Property GlobalName As String
			Get
				Return Me._globalName
			End Get
		End Property

		Public ReadOnly Property HasGlobalName As Boolean
			Get
				Return Not String.IsNullOrEmpty(Me._globalName)
			End Get
		End Property

		Public ReadOnly Property Index As Integer
			Get
				Return Me._index
			End Get
		End Property

		''' <summary>
		''' Settable after construction, unlike the configuration, which stays the instance created
		''' in the constructor.
		''' </summary>
		Public Property CanvasGuid As Guid
			Get
				Return Me._canvasGuid
			End Get
			Set(ByVal value As Guid)
				Me._canvasGuid = value
			End Set
		End Property


		''' <summary>
		''' Returns the result of Clone on the stored settings rather than the stored instance
		''' itself, or Nothing when none were assigned.
		''' </summary>
		Public ReadOnly Property ClonedCanvasSettings As StandaloneSettings
			Get
				' Just clone object
				If Not Me._canvasSettings Is Nothing Then Return Me._canvasSettings.Clone()

				Return Nothing
			End Get
		End Property

		Public Property CanvasSettings As StandaloneSettings
			Get
				Return Me._canvasSettings
			End Get
			Set(ByVal value As StandaloneSettings)
				Me._canvasSettings = value
			End Set
		End Property
		Public ReadOnly Property CanvasConfiguration As Belritro.Simplebim.Developer.Core.ModuleConfiguration
			Get
				Return Me._canvasConfig
			End Get
		End Property


	End Class
End Namespace
