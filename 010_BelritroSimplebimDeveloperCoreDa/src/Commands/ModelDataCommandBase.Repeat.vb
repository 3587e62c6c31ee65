Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Query

Namespace Commands
  ''' <summary>
  ''' Model is left to derived commands; the helpers below take the model as a parameter.
  ''' </summary>
  Public MustInherit Class ModelDataCommandBase
    Inherits ModelCommandBase

    ''' <summary>
    ''' Konstruktor.
    ''' </summary>
    Protected Sub New()
      MyBase.New()
    End Sub

    ''' <summary>
    ''' Vrací příslušný model.
    ''' </summary>
    Public MustOverride ReadOnly Property Model As Model

    ''' <summary>
    ''' Vrací modifikovanou kolekci řádků.
    ''' </summary>
    ''' <param name="actualRows">Aktuální (původní) kolekce řádků.</param>
    ''' <param name="modificationRowHandler">Rozhraní pro modifikaci kolekce řádků.</param>
    ''' <param name="model">Model.</param>
    Friend Function GetModifiedRowCollection(ByVal actualRows As RowCollection, ByVal modificationRowHandler As IModificationRowHandler, ByVal model As Model) As RowCollection

      ' A missing collection passes through as Nothing and the handler is not called.
      If actualRows Is Nothing Then Return Nothing

      ' modificationRowHandler is not checked here, so it must be set whenever actualRows is.
      Return modificationRowHandler.GetModifiedRowCollection(actualRows, model)
    End Function

    ''' <summary>
    ''' Vrací modifikovaný řádek.
    ''' </summary>
    ''' <param name="actualRow">Aktuální (původní) řádek.</param>
    ''' <param name="modificationRowHandler">Rozhraní pro modifikaci kolekce řádků.</param>
    ''' <param name="model">Model.</param>
    Friend Function GetModifiedRow(ByVal actualRow As Row, ByVal modificationRowHandler As IModificationRowHandler, ByVal model As Model) As Row
      ' Same rule for one row: Nothing comes back without calling the handler.
      If actualRow Is Nothing Then Return Nothing

      Return modificationRowHandler.GetModifiedRow(actualRow, model)
    End Function

  End Class
End Namespace
