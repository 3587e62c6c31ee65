Namespace Commands
  ''' <summary>
  ''' Every derived command reports the Cube level; it inherits CommandBase directly, not
  ''' ModelCommandBase.
  ''' </summary>
  Public MustInherit Class CubeCommandBase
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
        Return CommandLevel.Cube
      End Get
    End Property

  End Class
End Namespace
