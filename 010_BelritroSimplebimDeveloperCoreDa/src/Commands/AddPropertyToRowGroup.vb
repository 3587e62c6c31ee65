' Adds a property definition to a row group as an undoable model command. PerformCore first has
' the engine replace the stored group with the matching group in this command's model, then adds
' the definition. Only a successful add creates the inverse RemovePropertyFromRowGroup.
Namespace Commands
    Public Class AddPropertyToRowGroup
        Inherits ModelDataCommandBase

#Region " Fields "
        Private m_Group As DataModel.RowGroupBase
        Private m_Definition As DataModel.RowGroupPropertyDefinition
        Private m_Model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model

        Private m_Undo As RemovePropertyFromRowGroup
#End Region

#Region " Properties "
        Public ReadOnly Property Group As DataModel.RowGroupBase
            Get
                Return m_Group
            End Get
        End Property

        Public ReadOnly Property PropertyDefinition As DataModel.RowGroupPropertyDefinition
            Get
                Return m_Definition
            End Get
        End Property

#End Region

#Region " Methods "
        Friend Function PerformCore(ByVal engine As CommandEngine) As Boolean
            ' The replacement is stored back, so Group and the undo both refer to the model's
            ' instance.
            m_Group = engine.ReplaceGroupWithThatInModel(m_Group, Model)

            If m_Group.GroupProperties.Add(m_Definition) Then
                ' The undo receives the entry the group now holds under the definition's identity,
                ' not the definition itself.
                m_Undo = New RemovePropertyFromRowGroup(m_Group, m_Group.GroupProperties(m_Definition.Identity))

                Return True
            Else
                ' A rejected add leaves m_Undo as Nothing.
                Return False
            End If

        End Function
#End Region

#Region " ICommand implementation "
        Public Overrides ReadOnly Property IsUndoable As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property Model As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model
            Get
                Return Me.m_Model
            End Get
        End Property

        Public Overrides ReadOnly Property Undo As CommandBase
            Get
                ' Nothing until PerformCore has added the property.
                Return m_Undo
            End Get
        End Property
#End Region

    End Class
End Namespace
