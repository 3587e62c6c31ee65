Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Query
Namespace Commands
''' <summary>
''' Represents a command to remove rows from a row group.
''' </summary>
Public Class RemoveRowsFromRowGroup
    Inherits ModelDataCommandBase

#Region " Class Members "
    ''' <summary>
    ''' The group is replaced by its visited instance on each apply, so later applies and the undo
    ''' use that instance.
    ''' </summary>
    Private m_group As ManualRowGroup
    Private m_ModelView As RowCollection
    Private m_Model As Model
    ''' <summary>
    ''' Stays Nothing until an apply removes at least one row.
    ''' </summary>
    Private m_Undo As AddRowsToRowGroup
#End Region ' Class Members

    ''' <summary>
    ''' Creates the command to remove the rows from the row group.
    ''' </summary>
    ''' <param name="group">The row group from which the rows are removed.</param>
    ''' <param name="rows">The rows to remove.</param>
    Public Sub New( _
                    ByVal group As ManualRowGroup,
                    ByVal rows As IEnumerable(Of Row)
                    )
        MyBase.New()
        m_group = group
        ' The model is fixed here and passed as the context when the group and rows are visited on
        ' apply.
        m_Model = m_group.Model
        m_ModelView = New RowCollection(rows)
    End Sub ' New

#Region " ModelView "
    ''' <summary>
    ''' Gets the row group to which the rows are removed from.
    ''' </summary>
    Public ReadOnly Property Group() As ManualRowGroup
        Get
            Return m_group
        End Get
    End Property ' RowGroup

    ''' <summary>
    ''' Gets the rows that are removed from the row group.
    ''' </summary>
    Public ReadOnly Property Rows() As RowReadOnlyCollection
        Get
            Return m_ModelView.AsReadOnly
        End Get
    End Property ' Rows
#End Region ' ModelView

#Region " Command "
    ''' <summary>
    ''' Applies the command to the model data.
    ''' </summary>
    ''' <returns>True, if any row was removed from the row group.</returns>
    Friend Function InternalApply(ByVal change As FromChangeableToChangeableUndoVisitor, ByVal rowChange As FromChangeableToChangeableVisitor) As Boolean
        Dim removed As RowReadOnlyCollection = Nothing

        ' The group and rows are visited before removal so the removal works on the instances
        ' returned for the current model, not on the ones given at construction.
        m_group = DirectCast(change.Visit(m_group, Model), ManualRowGroup)
        m_ModelView = DirectCast(VisitRows(m_ModelView, rowChange, Model), RowCollection)
        ' The undo is built from the returned rows, so it adds back only the rows this apply
        ' removed.
        removed = m_group.RemoveRows(m_ModelView)

        If removed.Count <> 0 Then
            m_Undo = New AddRowsToRowGroup(m_group, removed)
            Return True
        End If

        Return False
    End Function ' Apply

    Public Overrides ReadOnly Property IsUndoable() As Boolean
        Get
            Return True
        End Get
    End Property ' IsUndoable

    Public Overrides ReadOnly Property Model() As Model
        Get
            Return m_Model
        End Get
    End Property ' Model

    Public Overrides ReadOnly Property Undo() As CommandBase
        Get
            Return m_Undo
        End Get
    End Property ' Undo
#End Region ' Command
End Class ' RemoveRowsFromRowGroup
End Namespace
