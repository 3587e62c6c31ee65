Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView

Namespace Commands
  ''' <summary>
  ''' Inherits CommandBase directly, not ModelCommandBase, so view commands report ModelView level
  ''' instead of Model level.
  ''' </summary>
  Public MustInherit Class ModelViewCommandBase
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
        Return CommandLevel.ModelView
      End Get
    End Property

    ''' <summary>
    ''' Vrací pohled modelu.
    ''' </summary>
    Public MustOverride ReadOnly Property ModelView As ModelView

  End Class
End Namespace
