' Outcome of evaluating an expression: IsError says whether ErrorResult describes a failure, Value
' holds the cell value, and HasUnit says whether Unit applies.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Units = Belritro.Simplebim.Developer.Core.Units

Namespace Query
Public Interface IExpressionResult

    ReadOnly Property IsError() As Boolean
    ReadOnly Property ErrorResult() As ExpressionErrorResult

    ReadOnly Property Value() As CellValueBase

    ReadOnly Property HasUnit() As Boolean
    ReadOnly Property Unit() As Units.UnitDefinitionBase

End Interface
End Namespace
