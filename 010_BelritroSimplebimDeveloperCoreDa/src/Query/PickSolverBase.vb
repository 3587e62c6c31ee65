Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView

Namespace Query

    ''' <summary>
    ''' Identity, equality, hashing and ordering of every solver rest only on Name. Description
    ''' plays no part.
    ''' </summary>
    Public MustInherit Class PickSolverBase
        Implements IPickSolver, System.IComparable(Of IPickSolver)

        Private _Name As String
        Private _Description As String


        ''' <summary>
        ''' Delegates to the IPickSolver implementation so both CompareTo contracts order solvers
        ''' the same way. other must not be Nothing, because its Name is read directly.
        ''' </summary>
        Public Function CompareTo(ByVal other As IPickSolver) As Integer Implements System.IComparable(Of IPickSolver).CompareTo
            Return Me.IPickSolver_CompareTo(other)
        End Function

        ''' <remarks>If the candidates have more than one picked row, the solver should pick only one of them</remarks>
        Public MustOverride Function GetPickedRow(candidates As RowViewCollection) As Belritro.Simplebim.Developer.Core.DataCube.DataModelView.RowView Implements IPickSolver.GetPickedRow


        ''' <summary>
        ''' Expand a picked row to all datarows that represent STATE (minimum one datarow).
        ''' </summary>
        Public MustOverride Function ExpandPickedRow(sampleRow As RowView) As RowViewCollection Implements IPickSolver.ExpandPickedRow

        ''' <summary>
        ''' Get a list of picked elements from the candidates. If more than one elements are picked by the solver, more than one row is returned
        ''' and the listitem is created redundantly.
        ''' </summary>
        Public MustOverride Function GetPickedRows(candidates As RowViewCollection) As RowViewCollection Implements IPickSolver.GetPickedRows

        ''' <summary>
        ''' Returns a collection of pick data for the actor, that represents the same state as the sample row.
        ''' </summary>
        ''' <remarks>Pick data with style DataRowPerPickData represents all the datarows that represent STATE. Therefore, the datrows the picksolver
        ''' would return assuming the pickdata as the pickset. PickDatArowPerData does not support filtering with actors.</remarks>
        Public MustOverride Function GetPickData(sampleRow As RowView, pickedRows As RowViewCollection, style As PickDataStyle) As PickData Implements IPickSolver.GetPickData

        ''' <summary>
        ''' Checks if the view is relevant for the filter. For example DataTableView filters require that the view is a DataTableVIew
        ''' </summary>
        Public MustOverride Function IsRelevant(modelView As ModelView) As Boolean Implements IPickSolver.IsRelevant


        Public MustOverride ReadOnly Property IsSingleObject As Boolean Implements IPickSolver.IsSingleObject

        ''' <summary>
        ''' Matches Equals, which also uses only the name. A name passed as Nothing to New has no
        ''' empty-string fallback, so this call then throws.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer Implements IPickSolver.GetHashCode
            Return Me._Name.GetHashCode()
        End Function

        ''' <summary>
        ''' Any IPickSolver with the same name is equal, even one of a different concrete type.
        ''' String.Equals is ordinal and case-sensitive.
        ''' </summary>
        Public Overrides Function Equals(obj As Object) As Boolean Implements IPickSolver.Equals
            If TypeOf obj Is IPickSolver Then
                Return Me._Name.Equals(DirectCast(obj, IPickSolver).Name)
            End If
            Return False
        End Function

        ''' <summary>
        ''' String.CompareTo is culture-sensitive, unlike the ordinal Equals, so sort order and
        ''' equality can disagree for some names.
        ''' </summary>
        Private Function IPickSolver_CompareTo(ByVal other As IPickSolver) As Integer Implements IPickSolver.CompareTo
            Return Me._Name.CompareTo(other.Name)
        End Function

        ''' <summary>
        ''' Both values are stored as given. Only the property setters turn Nothing into an empty
        ''' string.
        ''' </summary>
        Protected Sub New(name As String, description As String)
            Me._Name = name
            Me._Description = description
        End Sub

        ''' <summary>
        ''' Renaming changes the hash code, so a solver must not be renamed while it sits in a
        ''' hashed set or dictionary.
        ''' </summary>
        Property Name As String Implements IPickSolver.Name
            Get
                Return Me._Name
            End Get
            Set(value As String)
                If value Is Nothing Then value = String.Empty
                Me._Name = value
            End Set
        End Property

        Property Description As String Implements IPickSolver.Description
            Get
                Return Me._Description
            End Get
            Set(value As String)
                If value Is Nothing Then value = String.Empty
                Me._Description = value
            End Set
        End Property


    End Class

End Namespace
