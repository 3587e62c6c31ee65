Option Explicit On
Option Strict On

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Commands

    ''' <summary>
    ''' Removes one classification from a single row, from every in-scope row of a table, or from a
    ''' chosen set of rows. The rows returned by the removal are kept to build the undo command.
    ''' </summary>
    Public Class RemoveRowViewClassification

        Inherits ModelViewCommandBase

#Region " Constructors "
        Public Sub New(ByVal table As DataModelView.TableView, ByVal classification As ClassificationBase)
            MyBase.New()
            Me.Table = table
            Me.Classification = classification
            Me.AllRows = True
        End Sub

        Public Sub New(ByVal row As DataModelView.RowView, ByVal classification As ClassificationBase)
            MyBase.New()
            Me.Row = row
            Me.Classification = classification
        End Sub

#End Region

#Region " Properties "
        ''' <summary>
        ''' Gets the table that contains all rows to be removed
        ''' </summary>
        Public ReadOnly Property Table() As DataModelView.TableView

        ''' <summary>
        ''' Gets a value that specifies if all
        ''' rows should be removed from the table
        ''' </summary>
        Public ReadOnly Property AllRows() As Boolean


        Public ReadOnly Property SingleRow() As Boolean
            Get
                Return Row IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' The collection of rows the classification is removed from
        ''' </summary>
        Public ReadOnly Property Rows() As DataModelView.RowViewCollection

        ''' <summary>
        ''' Gets the row the classification is removed from
        ''' </summary>
        Public ReadOnly Property Row() As DataModelView.RowView

        ''' <summary>
        ''' Gets the classification to be removed from
        ''' the rows of the table
        ''' </summary>
        Public ReadOnly Property Classification() As ClassificationBase


        ''' <summary>
        ''' This uses the same precedence as Execute. A single row takes precedence over the
        ''' all-rows flag, and an empty selection gives Nothing, so Execute stops early.
        ''' </summary>
        Public Overrides ReadOnly Property ModelView() As ModelView
            Get

                If SingleRow Then
                    Return Row.Table.ModelView
                Else
                    If AllRows Then
                        Return Table.ModelView
                    Else
                        If Rows.Count <> 0 Then
                            Return Rows.First.Table.ModelView

                        Else
                            'Empty Result !!
                            Return Nothing
                        End If
                    End If
                End If
            End Get
        End Property

#End Region

#Region "Methods"

        Friend Function Execute() As Boolean
            Dim inputRows As DataModelView.RowViewCollection
            Dim removedRows As DataModelView.RowViewCollection = Nothing

            ' This must run before the call on ModelView below, because that call needs a non-null
            ' ModelView. It also drops any undo command left from an earlier run.
            If Me.ModelView Is Nothing Then
                Me.undoRemoveRowClassification = Nothing
                Return False
            End If

            If SingleRow Then
                inputRows = New DataModelView.RowViewCollection(Row)
            Else
                If AllRows Then
                    inputRows = New DataModelView.RowViewCollection(Table.InScopeRows)

                Else

                    inputRows = Rows

                End If

            End If
            With Me.ModelView
                ' The undo is built from this result rather than from inputRows.
                removedRows = .UAQQTyGR0H(Classification, inputRows)

            End With
            'If undo is possible ...
            If removedRows.Count > 0 Then

                Me.undoRemoveRowClassification = New AddRowViewClassification(removedRows, Classification)

                Return True
            Else

                ' Cleared so that Undo never hands back a command from an earlier run when nothing
                ' was removed this time.
                Me.undoRemoveRowClassification = Nothing

                Return False

            End If
        End Function

#End Region

#Region " Undo "

        ''' <summary>
        ''' Gets a value that specifies if
        ''' the command can be rolled back
        ''' </summary>
        Public Overrides ReadOnly Property IsUndoable() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Gets the UndoCommand object 
        ''' </summary>
        Public Overrides ReadOnly Property Undo() As CommandBase
            Get
                Return Me.undoRemoveRowClassification
            End Get
        End Property

        'UndoCommand
        Private undoRemoveRowClassification As AddRowViewClassification

#End Region

    End Class

End Namespace
