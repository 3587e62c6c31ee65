' Replaces disposed row groups and disposed row view groups with their counterparts in a target
' model or model view. Callers first register source-to-destination id pairs. The projection
' methods then follow the registered ids to a final group id and fetch that group from the target.
' Groups that are not disposed pass through unchanged.
Imports Belritro.simplebim.Developer.Core.Decimator
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView

Namespace Mapping
    Friend Class IdMappingGroups
        ''' <summary>
        ''' Maps a source group id to a destination id; a destination may itself be a registered
        ''' source, forming a chain.
        ''' </summary>
        Private _idMap As Dictionary(Of Integer, Integer)

        Friend Sub New()
            _idMap = New Dictionary(Of Integer, Integer)
        End Sub

#Region "Register Id assignment"

        Friend Sub RegisterIdMapping(sourceId As Integer, destinationId As Integer)
            If sourceId = -1 Then Exit Sub
            ' Add throws if this source id was already registered.
            _idMap.Add(sourceId, destinationId)
        End Sub

#End Region

#Region "Map to destination Id"

        Friend Function GetNewProjection(projection As RowGroupBase, targetModel As Model) As RowGroupBase
            Dim destGroupId As Integer

            If Not projection.IsDisposed Then Return projection
            destGroupId = projection.Key.Value

            ' Follows the chain to its end: with 5→8 and 8→12 registered, key 5 resolves to 12.
            While _idMap.ContainsKey(destGroupId)
                destGroupId = _idMap(destGroupId)
            End While

            Return targetModel.Groups(New GroupKey(destGroupId))
        End Function

        Friend Function GetNewProjections(items As IEnumerable(Of RowGroupBase), targetModel As Model) As RowGroupCollection
            Dim result As New RowGroupCollection

            For Each projection As RowGroupBase In items
                result.Add(GetNewProjection(projection, targetModel))
            Next

            Return result
        End Function

        Friend Function GetNewProjection(projection As RowViewGroup, targetModelView As ModelView) As RowViewGroup
            Dim destGroupValue As Integer

            If Not projection.IsDisposed Then Return projection
            destGroupValue = projection.KeyValue

            While _idMap.ContainsKey(destGroupValue)
                destGroupValue = _idMap(destGroupValue)
            End While

            ' Looked up only among the view's in-scope groups, by the resolved key value.
            Return targetModelView.InScopeGroups.Item(destGroupValue)
        End Function

        Friend Function GetNewProjections(items As IEnumerable(Of RowViewGroup), targetModelView As ModelView) As RowViewGroupCollection
            Dim result As New RowViewGroupCollection

            For Each view As RowViewGroup In items
                result.Add(GetNewProjection(view, targetModelView))
            Next

            Return result
        End Function
#End Region

    End Class
End Namespace
