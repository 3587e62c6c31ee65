Imports Belritro.simplebim.Developer.Core.DataCube.Collections
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace DataModel

  ''' <summary>
  ''' A collection of <see cref="RowGroup"/> objects.
  ''' </summary>
  Public NotInheritable Class RowGroupCollection
    Inherits ChainedKeyedCollection(Of GroupKey, RowGroupBase)

#Region " Constructor "

    ''' <summary>
    ''' Create a new <see cref="RowGroupCollection"/> collection.
    ''' </summary>
    Public Sub New()
      MyBase.New()
    End Sub

    ''' <summary>
    ''' Create a new <see cref="RowGroupCollection"/> collection and add a single <see cref="RowGroup"/> object.
    ''' </summary>
    ''' <param name="item">An <see cref="RowGroup"/> to add to the <see cref="RowGroupCollection"/> collection.</param>
    Public Sub New(ByVal item As RowGroupBase)
      MyBase.New()
      Me.Add(item)
    End Sub

    ''' <summary>
    ''' Create a new <see cref="RowGroupCollection"/> collection with the given <see cref="RowGroup"/> objects.
    ''' </summary>
    ''' <param name="items">One or more <see cref="RowGroup"/> objects to create the new collection.</param>
    Public Sub New(ByVal items As IEnumerable(Of RowGroupBase))
      MyBase.New()
      ' A Nothing argument makes For Each throw NullReferenceException, unlike Merge, which
      ' accepts Nothing.
      For Each item In items
        Me.Add(item)
      Next
    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' Adds only items whose key is not present yet, so on a duplicate the item already in this
    ''' collection is kept. Nothing is a no-op.
    ''' </summary>
    Public Sub Merge(ByVal other As IEnumerable(Of RowGroupBase))

      If other IsNot Nothing Then

        For Each item In other
          ' Checked per item, so a duplicate key inside other is added once, at its first
          ' occurrence.
          If Me.ContainsKey(item.Key) = False Then
            Me.Add(item)
          End If

        Next

      End If

    End Sub

    Public Function Clone() As RowGroupCollection

      ' Only the collection is new; each item is passed to Add as it is, in enumeration order.
      Dim copiedCollection As New RowGroupCollection
      For Each item In Me
        copiedCollection.Add(item)
      Next
      Return copiedCollection

    End Function

    Public Function AsReadOnly() As RowGroupReadOnlyCollection

      Return New RowGroupReadOnlyCollection(Me)

    End Function

#End Region

#Region "Overrides"

    ''' <summary>
    ''' Specifies how keys are extracted from items.
    ''' </summary>
    ''' <param name="item">An <see cref="RowGroup"/></param>
    ''' <returns>Group key of the given <see cref="RowGroup"/></returns>
    Protected Overrides Function GetKeyForItem(ByVal item As RowGroupBase) As GroupKey

      ' Merge and ContainsKey depend on this key, so two groups with equal keys count as the same
      ' entry.
      Return item.Key

    End Function

#End Region

  End Class

End Namespace
