' Written for the build from their one caller, ModelView.ReloadModel (ModelView.ReloadModel.vb): what a table
' view's classifications, a row view's appearance overrides and a table view's column identities
' were before the reload, kept by key so that the recreated views get them back.
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace DataModelView

    ''' <summary>
    ''' Copies of a table view's column and row classification maps (classification key value ->
    ''' column or row key values); copies, because disposing the old views empties their maps.
    ''' </summary>
    Friend NotInheritable Class TableViewClassificationState
        Implements IDisposable

        Friend Sub New(columnState As Dictionary(Of Integer, HashSet(Of Integer)), rowState As Dictionary(Of Integer, HashSet(Of Integer)))
            Me.ColumnState = Copy(columnState)
            Me.RowState = Copy(rowState)
        End Sub

        Friend ReadOnly Property ColumnState As Dictionary(Of Integer, HashSet(Of Integer))
        Friend ReadOnly Property RowState As Dictionary(Of Integer, HashSet(Of Integer))

        Private Shared Function Copy(state As Dictionary(Of Integer, HashSet(Of Integer))) As Dictionary(Of Integer, HashSet(Of Integer))
            Dim result As New Dictionary(Of Integer, HashSet(Of Integer))(state.Count)
            For Each entry In state
                result.Add(entry.Key, New HashSet(Of Integer)(entry.Value))
            Next
            Return result
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            ColumnState.Clear()
            RowState.Clear()
        End Sub

    End Class

    ''' <summary>The 3D and 2D appearance override keys of a row view.</summary>
    Friend NotInheritable Class RowViewAppearanceOverride

        Friend Sub New(appearance3DKey As String, appearance2DKey As String)
            Me.Appearance3DKey = appearance3DKey
            Me.Appearance2DKey = appearance2DKey
        End Sub

        Friend ReadOnly Property Appearance3DKey As String
        Friend ReadOnly Property Appearance2DKey As String

    End Class

    ''' <summary>A table view's key and, per in-scope column, the key of the column's identity.</summary>
    Friend NotInheritable Class TableViewIdentityState

        Friend Sub New(tableKey As TableKey)
            Me.TableKey = tableKey
        End Sub

        Friend ReadOnly Property TableKey As TableKey
        Friend ReadOnly Property ColumnKeys As New Dictionary(Of ColumnKey, IdentityKey)

    End Class

End Namespace
