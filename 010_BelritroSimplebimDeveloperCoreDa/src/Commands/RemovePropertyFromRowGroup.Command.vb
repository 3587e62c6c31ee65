Imports Belritro.simplebim.Developer.Core.Application.Commands
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification


Namespace Commands

    ''' <summary>
    ''' Command to remove a {RowGroupProperty} from the {RowGroupPropertyCollection} of a {RowGroup}
    ''' </summary>
    ''' <seealso cref="ModelDataCommandBase" />
    Public Class RemovePropertyFromRowGroup
        Inherits ModelDataCommandBase

        ''' <summary>
        ''' Replaced in Execute by the controller's current instance of the group.
        ''' </summary>
        Dim _group As DataModel.RowGroupBase

        Dim _property As DataModel.RowGroupProperty

        Dim _model As DataModel.Model

        ''' <summary>
        ''' Set only by an Execute that removed the property.
        ''' </summary>
        Dim _undoCommand As AddPropertyToRowGroup

        ''' <summary>
        ''' Get the RowGroup for the Command.
        ''' </summary>
        ''' <value>A RowGroup instance</value>
        Public ReadOnly Property Group As RowGroupBase
            Get
                Return Me._group
            End Get
        End Property

        ''' <summary>
        ''' Get the affected RowGroupProperty instance.
        ''' </summary>
        ''' <value>A RowGroupProperty instance</value>
        Public ReadOnly Property [Property] As RowGroupProperty
            Get
                Return Me._property
            End Get
        End Property

        ''' <summary>
        ''' Construct a {RemovePropertyFromRowGroup} Command
        ''' </summary>
        ''' <param name="Group">The RowGroup instance.</param>
        ''' <param name="axis">A <see cref="DataModel.RowGroupProperty" /> instance.</param>
        Public Sub New(ByVal Group As RowGroupBase, ByVal axis As RowGroupProperty)
            MyBase.New()
            Me._group = Group
            Me._property = axis
            ' Captured once here. Model keeps returning this value even after Execute replaces
            ' _group.
            Me._model = Group.Model
        End Sub

        ''' <summary>
        ''' Gets if the command is undoable.
        ''' </summary>
        ''' <value>Returns a Boolean -&gt; True</value>
        Public Overrides ReadOnly Property IsUndoable As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Gets the Model for the command.
        ''' </summary>
        ''' <value>A Model instance.</value>
        Public Overrides ReadOnly Property Model As DataModel.Model
            Get
                Return Me._model
            End Get
        End Property

        ''' <summary>
        ''' Execute the Command.
        ''' </summary>
        ''' <param name="controller">The instance of the ApplicationController which executes the command.</param>
        Friend Function Execute(ByVal rowGroupTracker As RowGroupTracker) As Boolean
            ' Replace the stored group with the controller's current instance. The removal and the
            ' undo below both use that instance, not the one given to the constructor.
            Me._group = rowGroupTracker.GetCurrentGroup(Me._group, Me.Model)

            ' There is nothing to do if the property is not in the collection.
            If Not Me._group.GroupProperties.RemoveValue(Me._property.Definition.Identity) Then
                ' On this path the undo command stays Nothing, so Undo returns Nothing.
                Return False ' {RowGroupPropertyDefinition} not present in the {RowGroupPropertyCollection}
            End If

            ' The property was removed from the property collection. The command is now undoable.
            Me._undoCommand = New AddPropertyToRowGroup(Me._group, Me._property.Definition)

            Return True
        End Function

        ''' <summary>
        ''' Nothing until Execute has removed the property. The undo is built from the property's
        ''' definition alone, so adding it back uses that definition rather than this
        ''' RowGroupProperty instance.
        ''' </summary>
        Public Overrides ReadOnly Property Undo As CommandBase
            Get
                Return Me._undoCommand
            End Get
        End Property

    End Class
End Namespace
