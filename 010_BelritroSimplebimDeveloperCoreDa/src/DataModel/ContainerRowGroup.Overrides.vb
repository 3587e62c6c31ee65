' Defines a row group that only groups other groups: it reports the container group type, holds no
' local rows and cannot filter its child groups. The base class drives it through overridden
' hooks. Here those hooks do nothing, except for writing an empty child section to the stream. All
' constructors pass straight to the base class, and those without a classification pass Nothing
' for it.
#Region " Imports "

Imports Belritro.simplebim.Developer.Core.DataCube.Serialization
Imports System.Diagnostics
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Collections
#End Region

#Region " ContainerRowGroup "
Namespace DataModel

	<DebuggerDisplay("ContainerRowGroup, Name = {name}")>
	Public Class ContainerRowGroup
		Inherits RowGroupBase

#Region " Construction "
		Public Sub New(name As String,
					   model As Model)

			MyBase.New(name, Nothing, model)

		End Sub

		Public Sub New(name As String,
					   classification As ClassificationBase,
			   model As Model)

			MyBase.New(name, classification, model)

		End Sub

		''' <summary>
		''' The Friend constructors also take the owning ModelRowGroupCollection, so only code
		''' inside the assembly can create a group already attached to a parent collection.
		''' </summary>
		Friend Sub New(parent As ModelRowGroupCollection,
					   name As String,
					   classification As ClassificationBase,
					   model As Model)

			MyBase.New(parent, name, classification, model)

		End Sub

		Friend Sub New(parent As ModelRowGroupCollection,
					   name As String,
					   model As Model)

			MyBase.New(parent, name, Nothing, model)
		End Sub
#End Region

#Region " RowGroupBase Implementation "
		Protected Overrides Sub AppendChildToStream(section As StreamSectionWriter)
			Dim childSection As StreamSectionWriter
			' Opens a child section tagged with byte 34 and closes it straight away, so nothing is
			' written inside it.
			childSection = New StreamSectionWriter(CByte(34), section)
			childSection.Close()
		End Sub

		Protected Overrides Sub HandlePrepareReplace(other As RowGroupBase)
			' Nothing to do
		End Sub

		Public Overrides ReadOnly Property GroupType As RowGroupType
			Get
				Return RowGroupType.Container
			End Get
		End Property

		Public Overrides ReadOnly Property CanHaveLocalRows As Boolean
			Get
				' Absolutely not
				Return False
			End Get
		End Property

		Public Overrides ReadOnly Property CanFilterChildGroups As Boolean
			Get
				Return False
			End Get
		End Property

		Protected Overrides Sub UpdateRowsIfNeeded()
			' Nothing to do
			' Containers does not have any rows
		End Sub

		Friend Overrides Sub HandleParentGroupChanged()
			' Nothing to do
		End Sub

		Protected Overrides Sub HandleChildGroupAdded(item As RowGroupBase)
			' Nothing to do
		End Sub

		Protected Overrides Sub HandleChildGroupRemoved(item As RowGroupBase)
			' Nothing to do
		End Sub

		Protected Overrides Sub HandleBaseDisposing()
			' Nothing to do
		End Sub

#End Region

	End Class

End Namespace
#End Region
