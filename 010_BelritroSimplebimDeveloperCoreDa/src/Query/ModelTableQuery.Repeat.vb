Imports Belritro.simplebim.Developer.Core.DataCube.DataModel

Namespace Query

  ''' <summary>
  ''' Represents a table query.
  ''' </summary>
  Public NotInheritable Class ModelTableQuery
    Inherits ModelQueryBase

#Region "Constructor"

    ''' <summary>
    ''' Creates a new instance.
    ''' </summary>
    ''' <param name="targetModel">The target model.</param>
    Public Sub New(targetModel As Model)
      ' Sealed; the target model is passed to the base unchanged, and this class adds no state of
      ' its own.
      MyBase.New(targetModel)
    End Sub

#End Region

  End Class

End Namespace
