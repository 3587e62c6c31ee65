Imports Belritro.simplebim.Developer.Core.DataCube.Collections
Imports Belritro.simplebim.Developer.Core.DataCube.Query

Namespace Query

  ''' <summary>
  ''' Picks and decimates rows.
  ''' </summary>
  Partial Public NotInheritable Class PickSolver
    Implements IComparable(Of PickSolver)

#Region "Fields"

    Private _name As String
    Private _description As String

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Stores name and description exactly as passed; only the Name and Description setters turn
    ''' Nothing into an empty string.
    ''' </summary>
    Public Sub New(
      name As String,
      description As String,
      showSampleRowPropertiesInTooltip As Boolean,
      candidateSolver As CandidateSolver,
      sampleExpander As SampleExpander
      )

      _candidateSolver = candidateSolver

      ' A missing expander becomes one of type None, so HasSampleExpander is True right after
      ' construction; only the setter can clear it.
      sampleExpander = If(sampleExpander Is Nothing, New SampleExpander(SampleExpansionType.None), sampleExpander)

      _name = name
      _sampleExpander = sampleExpander
      _description = description
      _showSampleRowPropertiesInTooltip = showSampleRowPropertiesInTooltip

    End Sub

    Public Sub New(
      name As String,
      description As String,
      tableFilter As TableQueryItem
      )
      Me.New(name, description, tableFilter, Nothing)
    End Sub



#End Region

#Region "Properties"

    Public Property Name As String
      Get
        Return _name
      End Get
      Set(value As String)
        If value Is Nothing Then
          value = String.Empty
        End If
        _name = value
      End Set
    End Property

    Public Property Description As String
      Get
        Return _description
      End Get
      Set(value As String)
        If value Is Nothing Then
          value = String.Empty
        End If
        _description = value
      End Set
    End Property

    Public Property ShowSampleRowPropertiesInTooltip As Boolean
      Get
        Return _showSampleRowPropertiesInTooltip
      End Get
      Set(value As Boolean)
        _showSampleRowPropertiesInTooltip = value
      End Set
    End Property


    Public ReadOnly Property CandidateSolver As CandidateSolver
      Get
        Return _candidateSolver
      End Get
    End Property


    Public Property SampleExpander As SampleExpander
      Get
        Return _sampleExpander
      End Get
      Set(value As SampleExpander)
        _sampleExpander = value
      End Set
    End Property

#End Region

#Region "Methods"

#Region "Overrides"

    ''' <summary>
    ''' Hash, Equals and CompareTo all use the name alone, so two solvers with the same name count
    ''' as equal whatever else they hold.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
      Return _name.GetHashCode
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
      ' Also catches Nothing, which returns False.
      If Not (TypeOf obj Is PickSolver) Then
        Return False
      End If
      Dim other As PickSolver = obj
      Return _name.Equals(other._name)
    End Function

#End Region

    ''' <summary>
    ''' String.CompareTo is culture-sensitive, while Equals compares ordinally.
    ''' </summary>
    Public Function CompareTo(other As PickSolver) As Integer Implements IComparable(Of PickSolver).CompareTo
      Return _name.CompareTo(other._name)
    End Function

#End Region


  End Class

End Namespace
