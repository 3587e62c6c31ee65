Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query


Namespace DataModel

	''' <summary>
	''' EventArgs class for RowGroup.RowGroupRemoved event.
	''' </summary>
	Public Class RowGroupRemovedEventArgs
		Inherits EventArgs


#Region "|  Fields / Properties  |"

		''' <summary>
		''' The args keep no reference to the removed group itself, so its key, classification and
		''' parent are stored separately to identify it.
		''' </summary>
		Private ReadOnly m_Key As GroupKey

		''' <summary>
		''' Gets the Key of the removed RowGroup.
		''' </summary>
		Public ReadOnly Property Key As GroupKey
			Get
				Return m_Key
			End Get
		End Property

		Private ReadOnly m_Classification As ClassificationBase

		''' <summary>
		''' Gets a value indicating whether the Classification is set
		''' (i.e. whether the removed RowGroup had a Classification).
		''' </summary>
		Public ReadOnly Property HasClassification As Boolean
			Get
				' Nothing means the removed group had no classification; check HasClassification
				' before reading Classification.
				Return m_Classification IsNot Nothing
			End Get
		End Property

		''' <summary>
		''' Gets the Classification of the removed RowGroup.
		''' </summary>
		Public ReadOnly Property Classification As ClassificationBase
			Get
				Return m_Classification
			End Get
		End Property

		Private ReadOnly m_LocalRows As RowCollection

		''' <summary>
		''' Gets a value indicating whether the set of local rows is not empty
		''' (i.e. whether the removed RowGroup had any local rows).
		''' </summary>
		Public ReadOnly Property HasLocalRows As Boolean
			Get
				' This relies on the constructor always setting m_LocalRows, so it is never
				' Nothing here.
				Return m_LocalRows.Count > 0
			End Get
		End Property

		''' <summary>
		''' Gets a read-only collection of the removed local rows.
		''' </summary>
		Public ReadOnly Property LocalRows As RowReadOnlyCollection
			Get
				Return m_LocalRows.AsReadOnly
			End Get
		End Property

		Private ReadOnly m_Parent As RowGroupBase

		''' <summary>
		''' Gets a value indicating whether the parent of the removed RowGroup is set.
		''' </summary>
		Public ReadOnly Property HasParent As Boolean
			Get
				' Nothing means the removed group had no parent; check HasParent before reading
				' Parent.
				Return m_Parent IsNot Nothing
			End Get
		End Property

		''' <summary>
		''' Gets the parent of the removed RowGroup.
		''' </summary>
		Public ReadOnly Property Parent As RowGroupBase
			Get
				Return m_Parent
			End Get
		End Property

#End Region


#Region "|  Class CodePart : Constructors  |"

		''' <summary>
		''' Constructor for the RowGroupRemovedEventArgs.
		''' </summary>
		Friend Sub New(ByVal key As GroupKey, ByVal classification As ClassificationBase, ByVal localRows As IEnumerable(Of Row), ByVal parent As RowGroupBase)
			MyBase.New()

			m_Key = key
			m_Classification = classification
			' The rows are held in a RowCollection of their own rather than the caller's
			' enumerable, and both HasLocalRows and LocalRows read from this field.
			m_LocalRows = New RowCollection(localRows)
			m_Parent = parent
		End Sub

#End Region

	End Class

End Namespace
