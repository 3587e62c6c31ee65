' Adds a classification to rows of a table view. It can target all in-scope rows of a table, a
' given row collection, or a single row. Execute applies the change through the model view and
' builds an undo group. The group holds one command that removes the classification again. In
' unique mode, it also holds one re-add command for each other classification of the same system
' that was stripped from the changed rows. Undo stays Nothing until Execute succeeds.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Commands
Partial Public Class AddRowViewClassification
    Inherits ModelViewCommandBase

#Region "Fields"

    Private _table As TableView
    Private _allRows As Boolean
    Private _rows As RowViewCollection
    Private _row As RowView
    Private _classification As ClassificationBase
    Private _unique As Boolean

    ''' <summary>
    ''' Filled by Execute; left Nothing if Execute found no model view or if no row was reported as
    ''' changed.
    ''' </summary>
    Private _undo As ModelViewCommandGroup

#End Region

#Region "Constructors"

    Public Sub New(ByVal table As TableView, classification As ClassificationBase)
        MyClass.New(table, classification, False)
    End Sub

    Public Sub New(ByVal rows As RowViewCollection, classification As ClassificationBase)
        MyClass.New(rows, classification, False)
    End Sub

    Public Sub New(ByVal row As RowView, classification As ClassificationBase)
        MyClass.New(row, classification, False)
    End Sub

    ''' <summary>
    ''' unique: other classifications of the same system are taken off the rows.
    ''' </summary>
    Public Sub New(ByVal table As TableView, classification As ClassificationBase, unique As Boolean)
        _table = table
        _allRows = True
        _classification = classification
        _unique = unique
    End Sub

    Public Sub New(ByVal rows As RowViewCollection, classification As ClassificationBase, unique As Boolean)
        _rows = rows
        _classification = classification
        _unique = unique
    End Sub

    Public Sub New(ByVal row As RowView, classification As ClassificationBase, unique As Boolean)
        _row = row
        _classification = classification
        _unique = unique
    End Sub

#End Region

#Region "Methods"

    Friend Function Execute() As Boolean
        If Me.ModelView Is Nothing Then
            Me._undo = Nothing
            Return False
        End If

        Dim targetRows As RowViewCollection
        ' A single row takes precedence, then the whole table, in the same order that ModelView
        ' uses. The table case takes the in-scope rows at execution time.
        If Me.SingleRow Then
            targetRows = New RowViewCollection(Me.Row)
        ElseIf Me.AllRows Then
            targetRows = New RowViewCollection(Me.Table.InScopeRows)
        Else
            targetRows = Me.Rows
        End If

        ' The returned collection is treated as the set of rows that were changed; an empty result
        ' ends Execute with no undo.
        Dim addedRows As RowViewCollection = Me.ModelView.AddRowClassifications_Internal(Me.Classification, targetRows)
        If addedRows.Count = 0 Then
            Me._undo = Nothing
            Return False
        End If

        Me._undo = New ModelViewCommandGroup(Me)
        ' The undo removes the classification from all target rows, taking the table from the
        ' first target row.
        Me._undo.Commands.Add(New RemoveRowViewClassification(targetRows.First.Table, Me.Classification, targetRows))

        If Me.Unique Then
            Dim classificationSystem As ClassificationBase = Me.Classification.System
            If classificationSystem IsNot Nothing Then
                ' Groups the changed rows by each other classification, so each one is removed in
                ' a single call and restored by a single command.
                Dim otherClassifications As New Dictionary(Of ClassificationBase, RowViewCollection)
                For Each rowView As RowView In addedRows
                    Dim existing As ClassificationReadOnlyCollection = rowView.Table.RowClassifications.GetRowClassifications(rowView, classificationSystem)
                    For Each other As ClassificationBase In existing
                        ' Skips the classification just added, so it is not stripped from the
                        ' rows.
                        If other = Me.Classification Then Continue For
                        If Not otherClassifications.ContainsKey(other) Then otherClassifications.Add(other, New RowViewCollection())
                        otherClassifications(other).Add(rowView)
                    Next
                Next
                ' For example, if row R already carries B from the same system as the new A, B is
                ' removed from R here. The undo group will later remove A from R and re-add B.
                For Each pair As KeyValuePair(Of ClassificationBase, RowViewCollection) In otherClassifications
                    Me.ModelView.RemoveRowClassifications(pair.Key, pair.Value)
                    ' Restore commands use the non-unique form, so re-adding one classification
                    ' during undo does not strip the others.
                    Dim command As New AddRowViewClassification(pair.Value, pair.Key)
                    Me._undo.Commands.Add(command)
                Next
            End If
        End If

        Return True
    End Function

#End Region

#Region "Properties"

    Public Overrides ReadOnly Property ModelView As DataModelView.ModelView
        Get
            If Me.SingleRow Then Return Me.Row.Table.ModelView
            If Me.AllRows Then Return Me.Table.ModelView
            ' An empty row collection yields Nothing, which makes Execute return False.
            If Me.Rows.Count <> 0 Then Return Me.Rows.First.Table.ModelView
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property Table As TableView
        Get
            Return Me._table
        End Get
    End Property
    Public ReadOnly Property AllRows As Boolean
        Get
            Return Me._allRows
        End Get
    End Property
    Public ReadOnly Property SingleRow As Boolean
        Get
            Return Me._row IsNot Nothing
        End Get
    End Property
    Public ReadOnly Property Rows As RowViewCollection
        Get
            Return Me._rows
        End Get
    End Property
    Public ReadOnly Property Row As RowView
        Get
            Return Me._row
        End Get
    End Property

    Public ReadOnly Property Classification As ClassificationBase
        Get
            Return Me._classification
        End Get
    End Property
    Public Overrides ReadOnly Property IsUndoable As Boolean
        Get
            Return True
        End Get
    End Property
    Public ReadOnly Property Unique As Boolean
        Get
            Return Me._unique
        End Get
    End Property
    Public Overrides ReadOnly Property Undo As CommandBase
        Get
            Return Me._undo
        End Get
    End Property

#End Region

End Class
End Namespace
