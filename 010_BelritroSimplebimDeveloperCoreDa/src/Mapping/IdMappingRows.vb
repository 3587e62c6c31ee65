' Maps rows and row references onto their current row ids, using a map of source to destination
' row ids filled through RegisterIdMapping. Live rows are returned as they are. Disposed rows and
' all reference values are resolved by following the map until an id has no further entry. A
' resolved row is then fetched from the target table that has the same table key.
Imports Belritro.simplebim.Developer.Core.Decimator
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Query

Namespace Mapping
    Friend Class IdMappingRows
        Private _idMap As Dictionary(Of Integer, Integer)

        Friend Sub New()
            _idMap = New Dictionary(Of Integer, Integer)
        End Sub

#Region "Register Id assignment"

        Friend Sub RegisterIdMapping(sourceId As Integer, destinationId As Integer)
            ' -1 is never stored; registering the same source again overwrites its destination.
            If sourceId = -1 Then Exit Sub

            If _idMap.ContainsKey(sourceId) Then
                _idMap(sourceId) = destinationId
            Else
                _idMap.Add(sourceId, destinationId)
            End If
        End Sub

#End Region

#Region "Map to destination Id"

        Friend Function GetNewProjection(projection As Row, targetModel As Model) As Row
            Dim destRowId As Integer

            If Not projection.IsDisposed Then Return projection
            destRowId = projection.KeyValue

            While _idMap.ContainsKey(destRowId)
                destRowId = _idMap(destRowId)
            End While

            ' The table key is kept from the old row; only the row id changes.
            Return targetModel.Tables.Item(projection.TableKeyValue).Rows(destRowId)
        End Function

        Friend Function GetNewProjections(items As IEnumerable(Of Row), targetModel As Model) As RowCollection
            Dim result As New RowCollection

            For Each projection As Row In items
                result.Add(GetNewProjection(projection, targetModel))
            Next

            Return result
        End Function

        Friend Function GetNewReferenceValue(referenceValue As ReferenceValue) As ReferenceValue
            ' Each step builds a new reference with the same table key, so the caller's value is
            ' not altered; an id with no entry returns the input as is.
            While _idMap.ContainsKey(referenceValue.RowKeyValue)
                Dim destRowId As Integer = _idMap(referenceValue.RowKeyValue)

                referenceValue = New ReferenceValue(referenceValue.TableKeyValue, destRowId)
            End While

            Return referenceValue
        End Function

        Friend Function GetNewReferenceValues(referenceList As ReferenceValueList) As ReferenceValueList
            Dim result As New ReferenceValueList

            For Each rf As ReferenceValue In referenceList
                result.Add(GetNewReferenceValue(rf))
            Next

            Return result
        End Function
#End Region

    End Class
End Namespace
