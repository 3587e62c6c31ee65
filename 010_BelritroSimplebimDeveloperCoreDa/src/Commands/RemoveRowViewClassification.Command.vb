Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Namespace Commands
''' <summary>
''' Represents a command to remove the classification from a row view.
''' </summary>
Public Class RemoveRowViewClassification
    Inherits ModelViewCommandBase

#Region " Class Members "
    Private m_Table As TableView
    ''' <summary>
    ''' Exactly one mode is set: a single row (m_row), all in-scope rows (m_all), or an explicit
    ''' list (m_rows).
    ''' </summary>
    Private m_all As Boolean
    Private m_rows As RowViewCollection
    Private m_row As RowView
    Private m_Classification As ClassificationBase
    Private m_Undo As AddRowViewClassification
#End Region ' Class Members

#Region " Constructors "
    ''' <summary>
    ''' Creates the remove command to remove the classification from a row view.
    ''' </summary>
    ''' <param name="row">The row to change.</param>
    ''' <param name="classification">The classification to remove.</param>
    Public Sub New( _
                    ByVal row As RowView,
                    ByVal classification As ClassificationBase _
                    )
        MyBase.New()
        ' The table is taken from the row so Table is set in every mode.
        m_Table = row.Table
        m_Classification = classification
        m_row = row
        m_all = False
    End Sub ' New

    ''' <summary>
    ''' Creates the remove command to remove the classification from all row views.
    ''' </summary>
    ''' <param name="table">The table, in wich all rows are changed.</param>
    ''' <param name="classification">The classification to remove.</param>
    Public Sub New( _
                    ByVal table As TableView, 
                    ByVal classification As ClassificationBase _
                    )
        MyBase.New()
        m_all = True
        ' Rows reports the in-scope rows at construction, but apply reads InScopeRows again, so
        ' the two can differ if the scope changes in between.
        m_rows = New RowViewCollection(table.InScopeRows)
        m_Table = table
        m_Classification = classification
    End Sub ' New

    ''' <summary>
    ''' Creates the remove command to remove the classification from the row views.
    ''' </summary>
    ''' <param name="table">The table, in which some rows are changed.</param>
    ''' <param name="classification">The classification to remove.</param>
    ''' <param name="rows">The rows to change.</param>
    Public Sub New( _
                    ByVal table As TableView, 
                    ByVal classification As ClassificationBase, 
                    ByVal rows As IEnumerable(Of RowView) _
                    )
        MyBase.New()
        m_all = False
        m_rows = New RowViewCollection(rows)
        m_Table = table
        m_Classification = classification
    End Sub ' New
#End Region ' Constructors

#Region " ModelView "
    ''' <summary>
    ''' Gets the ModelView the row view belongs to.
    ''' </summary>
    Public Overrides ReadOnly Property ModelView() As ModelView
        Get
            ' The single-row check must come first: m_rows is Nothing in that mode, so reaching
            ' Rows.Count would throw.
            If SingleRow Then
                Return Row.Table.ModelView
            ElseIf _
                AllRows Then
                Return Table.ModelView
            ElseIf Rows.Count <> 0 Then
                ' Only the first row's model view is used, so all given rows are expected to
                ' belong to the same model view.
                Return Rows.First.Table.ModelView
            End If

            ' Reached only for an empty explicit row list, which makes apply a no-op.
            Return Nothing
        End Get
    End Property ' ModelView

    ''' <summary>
    ''' Gets the table view in which the classification has been removed.
    ''' </summary>
    Public ReadOnly Property Table() As TableView
        Get
            Return m_Table
        End Get
    End Property ' Table

    ''' <summary>
    ''' Gets the information, if the command removed the classification from all rows.
    ''' </summary>
    Public ReadOnly Property AllRows() As Boolean
        Get
            Return m_all
        End Get
    End Property ' AllRows

    ''' <summary>
    ''' Gets the information if the command removed the classification from a single row.
    ''' </summary>
    Public ReadOnly Property SingleRow() As Boolean
        Get
            Return Not m_row Is Nothing
        End Get
    End Property ' SingleRow

    ''' <summary>
    ''' Gets the collection of row views, in which the classification has been removed.
    ''' </summary>
    Public ReadOnly Property Rows() As RowViewCollection
        Get
            Return m_rows
        End Get
    End Property ' Rows


    ''' <summary>
    ''' Gets the single row view, in which the classificaiton has been removed.
    ''' </summary>
    Public ReadOnly Property Row() As RowView
        Get
            Return m_row
        End Get
    End Property ' Row

    ''' <summary>
    ''' Gets the removed classification.
    ''' </summary>
    Public ReadOnly Property Classification() As ClassificationBase
        Get
            Return m_Classification
        End Get
    End Property ' Classification
#End Region ' ModelView

#Region " Command "
    Friend Function Execute() As Boolean
        Dim changed As RowViewCollection = Nothing
        Dim targets As RowViewCollection = Nothing

        ' An empty explicit row list changes nothing and leaves no undo.
        If ModelView Is Nothing Then
            m_Undo = Nothing
            Return False
        End If

        If SingleRow Then
            ' The single row is wrapped so the model view receives a collection in every mode.
            targets = New RowViewCollection(Row)
        ElseIf _
            AllRows Then
            targets = New RowViewCollection(Table.InScopeRows)
        Else
            targets = Rows
        End If

        ' The undo is built from the returned rows, so it adds the classification back only where
        ' this call removed it.
        changed = ModelView.RemoveRowClassifications_Internal(Classification, targets)

        If changed.Count <> 0 Then
            m_Undo = New AddRowViewClassification(changed, Classification)
            Return True
        Else
            ' Cleared so Undo never returns an undo left over from an earlier apply.
            m_Undo = Nothing
        End If

        Return False
    End Function ' InternalApply

    Public Overrides ReadOnly Property IsUndoable() As Boolean
        Get
            Return True
        End Get
    End Property ' IsUndoable

    Public Overrides ReadOnly Property Undo() As CommandBase
        Get
            Return m_Undo
        End Get
    End Property ' Undo
#End Region ' Command
End Class ' RemoveRowViewClassification
End Namespace
