' Command that adds a property definition to a row group and records the matching removal as its
' undo. The group's model is captured at construction and later used by Execute to look up the
' current group. Execute must succeed before Undo returns anything but Nothing.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Namespace Commands
    Public Class AddPropertyToRowGroup
        Inherits ModelDataCommandBase

        Private m_group As RowGroupBase
        Private m_propertyDefinition As RowGroupPropertyDefinition
        Private m_model As Model
        Private m_undoCommand As RemovePropertyFromRowGroup

        Public Sub New(group As RowGroupBase, propertyDefinition As RowGroupPropertyDefinition)

            m_group = group
            m_propertyDefinition = propertyDefinition
            m_model = group.Model

        End Sub

        Public ReadOnly Property Group As RowGroupBase
            Get
                Return m_group
            End Get
        End Property

        Public ReadOnly Property PropertyDefinition As RowGroupPropertyDefinition
            Get
                Return m_propertyDefinition
            End Get
        End Property


        Friend Function Execute(rowGroupTracker As RowGroupTracker) As Boolean
            ' The group held since construction is swapped for the tracker's current group for the
            ' model, so the property is added to that group.
            m_group = rowGroupTracker.GetCurrentGroup(m_group, Me.Model)

            If Not Me.Group.GroupProperties.Add(Me.PropertyDefinition) Then
                Return False
            End If


            ' The undo receives the property object that the group now stores under the
            ' definition's identity, not the definition that was passed in.
            Me.m_undoCommand = New RemovePropertyFromRowGroup(Me.Group, Me.Group.GroupProperties.Item(Me.PropertyDefinition.Identity))
            Return True
        End Function


        Public Overrides ReadOnly Property IsUndoable As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property Model As Model
            Get
                Return m_model
            End Get
        End Property

        Public Overrides ReadOnly Property Undo As CommandBase
            Get
                Return m_undoCommand
            End Get
        End Property

    End Class
End Namespace
