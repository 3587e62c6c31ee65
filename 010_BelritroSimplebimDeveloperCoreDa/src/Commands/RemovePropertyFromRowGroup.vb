' Removes one property, matched by its definition identity, from a row group. Only when a value
' was actually removed does it keep an AddPropertyToRowGroup for that group and definition as its
' undo.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Commands
    Public Class RemovePropertyFromRowGroup
        Inherits ModelDataCommandBase

        Private _group As RowGroupBase
        Private _property As RowGroupProperty
        Private _model As Model


        Private _undoAddProperty As AddPropertyToRowGroup

        Public ReadOnly Property [Group] As RowGroupBase
            Get
                Return _group
            End Get
        End Property
        Public ReadOnly Property [Property] As RowGroupProperty
            Get
                Return _property
            End Get
        End Property
        Friend Function FlushTransforms(ByVal preparedExecuted As CommandProcessor.PreparedCommands) As Boolean
            ' Uses the group instance returned by AddDirty, which replaces the stored one, so the
            ' removal and the undo command target the same object.
            _group = preparedExecuted.AddDirty(_group, Model)

            If (
                _group.GroupProperties.RemoveValue(_property.Definition.Identity)) Then
                _undoAddProperty = New AddPropertyToRowGroup(_group, _property.Definition)
                Return True
            End If

            ' Nothing was removed, so no undo command is created here and Undo is left unset by
            ' this call.
            Return False

        End Function

        Public Overrides ReadOnly Property IsUndoable As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property Model As Model
            Get
                Return _model
            End Get
        End Property

        Public Overrides ReadOnly Property Undo As CommandBase
            Get
                Return _undoAddProperty
            End Get
        End Property

    End Class
End Namespace
