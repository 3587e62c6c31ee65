Imports System.Collections.ObjectModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace Commands
    ''' <summary>
    ''' Removes a list of actors from a row.
    ''' </summary>
    Public Class RemoveActorsFromRow
        Inherits ModelDataCommandBase

        ''' <summary>
        ''' The row from which the actors should be removed.
        ''' </summary>
        Private m_Row As Row
        Public ReadOnly Property Row As Row
            Get
                Return Me.m_Row
            End Get
        End Property

        ''' <summary>
        ''' The table of the row.
        ''' </summary>
        Private m_Table As Table
        ''' <summary>
        ''' Captured at construction and not refreshed when execution replaces the row.
        ''' </summary>
        Public ReadOnly Property Table As Table
            Get
                Return Me.m_Table
            End Get
        End Property

        ''' <summary>
        ''' The keys of the actors to be removed.
        ''' </summary>
        Private m_ActorKeys As List(Of ActorKey)
        ''' <summary>
        ''' Read-only view over a copy of the keys passed in, so neither the caller's sequence nor
        ''' this property can change what gets removed.
        ''' </summary>
        Public ReadOnly Property ActorKeys As ReadOnlyCollection(Of ActorKey)
            Get
                Return Me.m_ActorKeys.AsReadOnly()
            End Get
        End Property
        ''' <summary>
        ''' The model to which the row belongs.
        ''' </summary>
        Private m_DataModel As Model
        ''' <summary>
        ''' Creates a new instance of the <c>RemoveActorsFromRow</c> command.
        ''' </summary>
        ''' <param name="row">The row from which the actors should be removed.</param>
        ''' <param name="actors">The keys of the actors to be removed.</param>
        Public Sub New(ByVal row As Row, ByVal actors As IEnumerable(Of ActorKey))
            Me.m_Row = row
            ' A Nothing row throws here.
            Me.m_Table = Me.m_Row.Table
            Me.m_ActorKeys = New List(Of ActorKey)(actors)
            ' The model is fixed here rather than read from the row, so Model keeps returning it
            ' after execution swaps the row.
            Me.m_DataModel = Me.m_Row.Model
        End Sub

        ''' <summary>
        ''' Removes the actors from the reference geometry of the row.
        ''' </summary>
        ''' <param name="dataModelService">The data model service.</param>
        ''' <returns>True, if at least one actor was removed and an undo command was created.</returns>
        Friend Function TryExecuteCore(dataModelService As Application.DataModelService) As Boolean
            ' The returned row replaces the stored one, and the removals below run against it.
            Me.m_Row = dataModelService.ExecuteCommand(Me.m_Row, Me.Model)

            Dim qualifiedActorKeys As New List(Of ActorKey)
            For Each actorKey As ActorKey In Me.m_ActorKeys
                ' Only keys for which RemoveActor returns True are kept, so undo adds back exactly
                ' the keys whose removal succeeded.
                If Me.Row.ReferenceGeometry.RemoveActor(actorKey) Then
                    qualifiedActorKeys.Add(actorKey)
                End If
            Next

            ' With nothing removed, no undo command is created, Undo stays Nothing and the caller
            ' gets False.
            If qualifiedActorKeys.Count <> 0 Then
                Me.m_SubCommand = New AddActorsToModelRow(Me.Row, qualifiedActorKeys)
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        '''  Gets a value indicating whether the command can be undone.
        ''' </summary>
        ''' <value>Always returns true.</value>
        ''' <remarks>Property is overridden in the base class.</remarks>
        Public Overrides ReadOnly Property IsUndoable As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Gets the data model to which the command is bound.
        ''' </summary>
        ''' <value>The data model.</value>
        ''' <remarks>Property is overridden in the base class.</remarks>
        Public Overrides ReadOnly Property Model As DataModel.Model
            Get
                Return Me.m_DataModel
            End Get
        End Property

        ''' <summary>
        '''  Gets the Undo command.
        ''' </summary>
        ''' <value>A <c>AddActorsToModelRow</c> instance or null, if no undo command was created.</value>
        ''' <remarks>Property is overridden in the base class.</remarks>
        Public Overrides ReadOnly Property Undo As CommandBase
            Get
                Return m_SubCommand
            End Get
        End Property

        Private m_SubCommand As AddActorsToModelRow
    End Class
End Namespace
