' Attaches a classification to one row, to every in-scope row of a table, or to a given set of
' rows, and records how to reverse the change. Execute works out the target rows and asks the
' model view to add the classification. It then builds an undo group. When the command is unique,
' it also removes the row's other classifications from the same system and queues undo commands
' that add them back.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace Commands
Partial Public Class AddRowViewClassification
    Inherits ModelViewCommandBase

#Region "Properties"
    ''' <summary>
    ''' The target is chosen in a fixed order: a single row first, then the all-rows flag, then the
    ''' first row of the collection. An empty collection yields Nothing, and Execute then fails.
    ''' </summary>
    Public Overrides ReadOnly Property ModelView As ModelView
        Get
            If SingleRow Then
                Return _row.Table.ModelView
            ElseIf AllRows Then
                Return _table.ModelView
            ElseIf _rows.Count <> 0 Then
                Return _rows.First.Table.ModelView
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property Table As TableView
        Get
            Return _table
        End Get
    End Property

    Public ReadOnly Property AllRows As Boolean
        Get
            Return _allrows
        End Get
    End Property

    Public ReadOnly Property SingleRow As Boolean
        Get
            Return _row IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property Rows As RowViewCollection
        Get
            Return _rows
        End Get
    End Property

    Public ReadOnly Property Row As RowView
        Get
            Return _row
        End Get
    End Property

    Public ReadOnly Property Classification As ClassificationBase
        Get
            Return _classification
        End Get
    End Property

    Public Overrides ReadOnly Property IsUndoable As Boolean
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property Unique As Boolean
        Get
            Return _unique
        End Get
    End Property

    Public Overrides ReadOnly Property Undo As CommandBase
        Get
            Return _undo
        End Get
    End Property
#End Region

#Region "Constructor"
    ''' <summary>
    ''' The two-argument constructors pass False for unique, so these commands never remove other
    ''' classifications from the same system.
    ''' </summary>
    Public Sub New(table As TableView, classification As ClassificationBase)
        Me.New(table, classification, False)
    End Sub

    Public Sub New(rows As RowViewCollection, classification As ClassificationBase)
        Me.New(rows, classification, False)
    End Sub

    Public Sub New(row As RowView, classification As ClassificationBase)
        Me.New(row, classification, False)
    End Sub
#End Region

#Region "Functions"
    ''' <summary>
    ''' Returns False and clears the undo when there is no model view or no row was added. Otherwise
    ''' the undo group starts with removing the new classification.
    ''' </summary>
    Friend Function Execute() As Boolean
        If ModelView Is Nothing Then
            _undo = Nothing
            Return False
        End If

        Dim rows As RowViewCollection
        If SingleRow Then
            rows = New RowViewCollection(_row)
        ElseIf AllRows Then
            rows = New RowViewCollection(_table.InScopeRows)
        Else
            rows = _rows
        End If

        ' Only rows that actually gained the classification come back. The uniqueness pass works
        ' on these rows, while the removal undo covers all target rows.
        Dim added As RowViewCollection = ModelView.AddRowClassifications(_classification, rows)
        If added.Count = 0 Then
            _undo = Nothing
            Return False
        End If

        _undo = New ModelViewCommandGroup(Me)
        _undo.Commands.Add(New RemoveRowViewClassification(rows, _classification))

        If Not _unique Then
            Return True
        End If

        Dim system As ClassificationBase = _classification.System
        If system Is Nothing Then
            Return True
        End If

        ' Groups the affected rows by each other classification in the same system, so there is
        ' one remove call and one undo per classification. For example, rows A and B carrying X,
        ' plus A carrying Y, give X→[A,B] and Y→[A].
        Dim sortedrows As New Dictionary(Of ClassificationBase, RowViewCollection)

        For Each row In added
            Dim classification As ClassificationReadOnlyCollection = row.Table.RowClassifications.GetRowClassifications(row, system)

            For Each c In classification
                ' The classification just added shows up in the row's list and must stay.
                If c = _classification Then
                    Continue For
                ElseIf Not sortedrows.ContainsKey(c) Then
                    sortedrows.Add(c, New RowViewCollection)
                End If
                sortedrows(c).Add(row)
            Next
        Next

        Dim undo As AddRowViewClassification
        For Each n In sortedrows
            ModelView.RemoveRowClassifications(n.Key, n.Value)
            ' Each undo adds a removed classification back to exactly the rows it was taken from.
            undo = New AddRowViewClassification(n.Value, n.Key)
            _undo.Commands.Add(undo)
        Next

        Return True
    End Function
#End Region

End Class
End Namespace
