Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Commands

  ''' <summary>
  ''' Undoable command that clears the 3D transformation matrix of an actor in the specified model.
  ''' </summary>
  Public Class ClearActor3DTransformationMatrix
    Inherits ModelDataCommandBase

#Region " Properties "

    ''' <summary>
    ''' Actor to clear the transformation for.
    ''' </summary>
    Public ReadOnly Property Actor As Actor3D

    ''' <summary>
    ''' Original transformation matrix.
    ''' </summary>
    Private matrix As Double()


    Public Overrides ReadOnly Property Model As Model

#End Region

    ''' <summary>
    ''' The actor's matrix at construction is kept for the undo.
    ''' </summary>
    Public Sub New(actor As Actor3D, model As Model)
      Me.Actor = actor
      Me.Model = model
      matrix = If(actor.HasTransformation, actor.TransformationMatrix, Nothing)
    End Sub

#Region " Methods "

    Friend Function Execute() As Boolean
      ' With no saved matrix nothing is cleared, because undo would have nothing to restore.
      If matrix Is Nothing Then Return False

      Actor.ClearTransformation()

      Return True
    End Function

    ''' <summary>
    ''' Checks if command is undoable.
    ''' </summary>
    Public Overrides ReadOnly Property IsUndoable As Boolean
      Get
        Return True
      End Get
    End Property

    Public Overrides ReadOnly Property Undo As CommandBase
      Get
        ' Each read builds a new command that reapplies the saved matrix to the same actor.
        Return New SetActor3DTransformationMatrix(Actor, matrix, Model)
      End Get
    End Property

#End Region

  End Class

End Namespace
