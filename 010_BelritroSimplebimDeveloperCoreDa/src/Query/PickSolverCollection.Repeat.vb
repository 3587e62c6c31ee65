Imports Belritro.simplebim.Developer.Core.DataCube.Collections

Namespace Query

  ''' <summary>
  ''' Represents a collection of <see cref="PickSolver"/> objects.
  ''' </summary>
  Public NotInheritable Class PickSolverCollection
    Inherits ChainedKeyedCollection(Of String, PickSolver)

    ''' <summary>
    ''' Items are keyed by Name, the same value that decides PickSolver equality and ordering.
    ''' </summary>
    Protected Overrides Function GetKeyForItem(item As PickSolver) As String
      Return item.Name
    End Function

  End Class

End Namespace
