Namespace Query

  ''' <summary>
  ''' This class represents a RowBucket. A RowBucket is a query result.
  ''' </summary>
  Public NotInheritable Class RowBucket
    Inherits RowCollection

#Region "Fields"

    Private _name As String

#End Region

#Region "Constructors"

    Public Sub New()
      MyBase.New()
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Starts as Nothing and accepts Nothing; unlike PickSolver.Name, no empty-string substitution
    ''' is made.
    ''' </summary>
    Public Property Name As String
      Get
        Return _name
      End Get
      Set(value As String)
        _name = value
      End Set
    End Property

#End Region

  End Class

End Namespace
