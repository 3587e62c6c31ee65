' Sets a 3D actor's transformation matrix as an undoable command. The matrix the actor had when
' the command was built, or Nothing if it had none, decides the undo: a clear command when
' Nothing, otherwise a set command carrying that old matrix.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace Commands
Partial Public Class SetActor3DTransformationMatrix
    Inherits ModelDataCommandBase

    Private mActor As Actor3D
    Private mMatrix As Double()
    Private mModel As Model
    Private mUndoMatrix As Double()

    ''' <summary>
    ''' The actor's matrix at construction is kept for the undo.
    ''' </summary>
    Public Sub New(actor As Actor3D, matrix As Double(), model As Model)
        mActor = actor
        mMatrix = matrix
        mModel = model
        mUndoMatrix = If(actor.HasTransformation, actor.TransformationMatrix, Nothing)
    End Sub

    Public ReadOnly Property Actor As Actor3D
        Get
            Return mActor
        End Get
    End Property

    Public ReadOnly Property Matrix As Double()
        Get
            If mMatrix Is Nothing Then Return Nothing
            ' Hands out a clone so callers can't change the array this command will apply.
            Return CType(mMatrix.Clone(), Double())
        End Get
    End Property

    Friend Function Execute() As Boolean
        ' Example: a new matrix of Nothing for an actor with no transformation gives False without
        ' touching the actor.
        If mMatrix Is Nothing AndAlso mUndoMatrix Is Nothing Then Return False
        mActor.SetTransformationMatrix(mMatrix)
        Return True
    End Function

    Public Overrides ReadOnly Property IsUndoable As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property Undo As CommandBase
        Get
            Dim result As CommandBase
            ' A fresh command is built on every read; its constructor captures the actor's matrix
            ' at that time as its own undo.
            If mUndoMatrix Is Nothing Then
                result = New ClearActor3DTransformationMatrix(mActor, mModel)
            Else
                result = New SetActor3DTransformationMatrix(mActor, mUndoMatrix, mModel)
            End If
            Return result
        End Get
    End Property

    Public Overrides ReadOnly Property Model As Model
        Get
            Return mModel
        End Get
    End Property

End Class
End Namespace
