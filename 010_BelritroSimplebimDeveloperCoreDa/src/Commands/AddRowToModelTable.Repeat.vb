' Adds a new row to a model table and records the row's key at this command's position in a
' command register. It keeps a removal command for that same row as the undo step.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel

Namespace Commands
''' <summary>A command adding a row to a table.</summary>
Public Class AddRowToModelTable : Inherits ModelDataCommandBase
#Region "Initialization"

    Private _table As DataModel.Table
    Private _position As Integer
    Private db As RemoveRowFromModelTable
#End Region

#Region "Properties"

    Public Overrides ReadOnly Property Model As Model
        Get
            Return Me.Table.Model
        End Get
    End Property

    ''' <summary>Gets the table.</summary>
    Public ReadOnly Property Table As Table
        Get
            Return _table
        End Get
    End Property

    Friend ReadOnly Property Position As Integer
        Get
            Return _position
        End Get
    End Property

    Public Overrides ReadOnly Property IsUndoable As Boolean
        Get
            Return True
        End Get
    End Property

    Friend Function Execute(ByVal commandRegister As Belritro.simplebim.Developer.Core.ICommandRegistration) As Boolean
        Dim r As Row = Me.Table.Rows.Add()
        ' The undo command is bound to the row just created, so Undo returns Nothing until Execute
        ' has run.
        db = New RemoveRowFromModelTable(r)
        ' The register gets the row's key, not the row object, and the position comes from this
        ' command rather than from where Rows.Add placed the row.
        commandRegister.InsertRowAt(Me.Position, r.KeyValue)
        Return True
    End Function

    Public Overrides ReadOnly Property Undo As CommandBase
        Get
            Return db
        End Get
    End Property

#End Region

End Class
End Namespace
