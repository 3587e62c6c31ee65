Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

''' <summary>
''' Primitives for validating a single value
''' </summary>
Public MustInherit Class ItemValidationResultBase
    Inherits ValidationResultBase

    ''' <summary>
    ''' Item may be Nothing. The group property implementation treats that as an empty cell.
    ''' </summary>
    Public MustOverride Function GetValueValidationResult(item As CellValueBase) As ValueValidationResult


End Class
