' A named strategy for picking rows from candidate row views: one row or several, widening a
' sample row, and building pick data at a chosen style. IsRelevant tells whether it applies to a
' model view; CompareTo and the redeclared Equals and GetHashCode let solvers be ordered and
' matched.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView

Namespace Query
Public Interface IPickSolver
    Property Name() As String
    Property Description() As String

    Function GetPickedRow(ByVal candidates As RowViewCollection) As RowView
    Function GetPickedRows(ByVal candidates As RowViewCollection) As RowViewCollection
    Function ExpandPickedRow(ByVal sampleRow As RowView) As RowViewCollection

    Function GetPickData(ByVal sampleRow As RowView, ByVal pickedRows As RowViewCollection, ByVal style As PickDataStyle) As PickData

    ReadOnly Property IsSingleObject() As Boolean

    Function IsRelevant(ByVal modelView As DataModelView.ModelView) As Boolean

    Function GetHashCode() As Integer
    Function Equals(ByVal obj As Object) As Boolean
    Function CompareTo(ByVal other As IPickSolver) As Integer

End Interface
End Namespace
