Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView

Namespace Commands

    ''' <summary>
    ''' Written for the build from the callers in CommandEngine and the model commands: remembers
    ''' which row key replaced which, so that a command holding a row from before an undo (the row
    ''' was removed and added again under a new key) finds the row that stands for it now.
    ''' </summary>
    Friend NotInheritable Class RowTracker

        Private ReadOnly _replacedKeyValues As New Dictionary(Of Integer, Integer)

        ''' <summary>
        ''' Records that the row with key value oldKeyValue now stands under newKeyValue.
        ''' </summary>
        Friend Sub AddReplacedKey(oldKeyValue As Integer, newKeyValue As Integer)
            If oldKeyValue <> newKeyValue Then _replacedKeyValues(oldKeyValue) = newKeyValue
        End Sub

        Friend Function GetCurrentKeyValue(keyValue As Integer) As Integer
            Dim newKeyValue As Integer
            While _replacedKeyValues.TryGetValue(keyValue, newKeyValue)
                keyValue = newKeyValue
            End While
            Return keyValue
        End Function

        ''' <summary>
        ''' The live row of model that stands for row, or row itself when it is live.
        ''' </summary>
        Friend Function GetCurrentRow(row As Row, model As Model) As Row
            If row Is Nothing Then Return Nothing
            Dim keyValue As Integer = GetCurrentKeyValue(row.KeyValue)
            If Not row.IsDisposed AndAlso keyValue = row.KeyValue Then Return row
            Dim current As Row = Nothing
            For Each table As Table In model.Tables
                If table.TryGetRow(keyValue, current) Then Return current
            Next
            Return row
        End Function

        ''' <summary>
        ''' A reference to a replaced row, pointed at the row that stands for it now.
        ''' </summary>
        Friend Function CopyReferenceValueFrom(value As CellValues.ReferenceValue) As CellValues.ReferenceValue
            Dim keyValue As Integer = GetCurrentKeyValue(value.RowKeyValue)
            If keyValue = value.RowKeyValue Then Return value
            Return New CellValues.ReferenceValue(value.TableKeyValue, keyValue)
        End Function

        Friend Function CopyReferenceValueFrom(value As CellValues.ReferenceValueList) As CellValues.ReferenceValueList
            Dim current As New CellValues.ReferenceValueList
            For Each item As CellValues.ReferenceValue In value
                current.Add(CopyReferenceValueFrom(item))
            Next
            Return current
        End Function

        Friend Function GetCurrentRows(rows As Query.RowCollection, model As Model) As Query.RowCollection
            If rows Is Nothing Then Return Nothing
            Dim current As New Query.RowCollection
            For Each row As Row In rows
                current.Add(GetCurrentRow(row, model))
            Next
            Return current
        End Function

    End Class

    ''' <summary>
    ''' Written for the build from the callers in CommandEngine and the row-group commands: the same
    ''' as <see cref="RowTracker"/> for row groups and their views.
    ''' </summary>
    Friend NotInheritable Class RowGroupTracker

        Private ReadOnly _replacedKeyValues As New Dictionary(Of Integer, Integer)

        Friend Sub AddReplacedKey(oldKeyValue As Integer, newKeyValue As Integer)
            If oldKeyValue <> newKeyValue Then _replacedKeyValues(oldKeyValue) = newKeyValue
        End Sub

        Friend Function GetCurrentKeyValue(keyValue As Integer) As Integer
            Dim newKeyValue As Integer
            While _replacedKeyValues.TryGetValue(keyValue, newKeyValue)
                keyValue = newKeyValue
            End While
            Return keyValue
        End Function

        Friend Function GetCurrentGroup(group As RowGroupBase, model As Model) As RowGroupBase
            If group Is Nothing Then Return Nothing
            Dim keyValue As Integer = GetCurrentKeyValue(group.KeyValue)
            If Not group.IsDisposed AndAlso keyValue = group.KeyValue Then Return group
            Dim current As RowGroupBase = Nothing
            If model.Groups.TryGetGroup(keyValue, current) Then Return current
            Return group
        End Function

        Friend Function GetCurrentGroups(groups As RowGroupCollection, model As Model) As RowGroupCollection
            Dim current As New RowGroupCollection
            For Each group As RowGroupBase In groups
                current.Add(GetCurrentGroup(group, model))
            Next
            Return current
        End Function

        Friend Function GetCurrentGroups(groups As RowViewGroupCollection, modelView As ModelView) As RowViewGroupCollection
            Dim current As New RowViewGroupCollection
            For Each group As RowViewGroup In groups
                Dim keyValue As Integer = GetCurrentKeyValue(group.KeyValue)
                Dim currentGroup As RowViewGroup = Nothing
                If (group.IsDisposed OrElse keyValue <> group.KeyValue) AndAlso
                    modelView.InScopeGroups.TryGetGroup(keyValue, currentGroup) Then
                    current.Add(currentGroup)
                Else
                    current.Add(group)
                End If
            Next
            Return current
        End Function

    End Class

End Namespace
