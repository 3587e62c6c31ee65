Imports Belritro.simplebim.Developer.Core.DataCube.Serialization

Namespace Query

  ''' <summary>
  ''' Base class for all query items.
  ''' </summary>
  Public MustInherit Class QueryItemBase

#Region "Methods"

#Region "Serialization"

    ''' <summary>
    ''' Being Friend MustOverride, only types inside this assembly can derive from this class.
    ''' </summary>
    Friend MustOverride Sub WriteTo(section As StreamSectionWriter)

#End Region

#End Region

  End Class

End Namespace
