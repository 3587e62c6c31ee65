' Builds a pick solver from a name, a description, an optional candidate solver and a sample
' expander. Instances sort by name through CompareTo. The second constructor wraps a table filter
' in a CandidateSolver and forwards to the first.
Imports Belritro.simplebim.Developer.Core.DataCube.Collections
Imports Belritro.simplebim.Developer.Core.DataCube.Query

Namespace Query

  ''' <summary>
  ''' Picks and decimates rows.
  ''' </summary>
  Partial Public NotInheritable Class PickSolver
    Implements IComparable(Of PickSolver)

#Region "Constructors"

    Public Sub New(
      name As String,
      description As String,
      showSampleRowPropertiesInTooltip As Boolean,
      candidateSolver As CandidateSolver,
      sampleExpander As SampleExpander
      )

      MyBase.New(name, description)
      _candidateSolver = candidateSolver

      ' A missing expander becomes one with SampleExpansionType.None, so _sampleExpander is never
      ' Nothing.
      sampleExpander = If(sampleExpander Is Nothing, New SampleExpander(SampleExpansionType.None), sampleExpander)

      _sampleExpander = sampleExpander
      _showSampleRowPropertiesInTooltip = showSampleRowPropertiesInTooltip

    End Sub

    ''' <summary>
    ''' The table filter, when given, becomes the candidate solver.
    ''' </summary>
    Public Sub New(name As String, description As String, tableFilter As TableQueryItem, sampleExpander As SampleExpander)
      ' A Nothing filter yields a Nothing candidate solver. This path always turns tooltip
      ' properties off.
      Me.New(name, description, False, If(tableFilter Is Nothing, Nothing, New CandidateSolver(tableFilter)), sampleExpander)
    End Sub

#End Region


#Region "Methods"


    Public Function CompareTo(other As PickSolver) As Integer Implements IComparable(Of PickSolver).CompareTo
      ' Compares names with String.CompareTo, so a Nothing name or a Nothing other throws.
      Return Name.CompareTo(other.Name)
    End Function

#End Region


  End Class

End Namespace
