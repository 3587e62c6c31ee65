Namespace Commands
  ''' <summary>
  ''' Every derived command reports the Model level, including ModelCommandGroup and CopyValuesBase.
  ''' </summary>
  Public MustInherit Class ModelCommandBase
    Inherits CommandBase

    ''' <summary>
    ''' Konstruktor.
    ''' </summary>
    Protected Sub New()
      MyBase.New()
    End Sub

    ''' <summary>
    ''' Vrací level příkazu.
    ''' </summary>
    Public Overrides ReadOnly Property Level As CommandLevel
      Get
        Return CommandLevel.Model
      End Get
    End Property
  End Class
End Namespace
