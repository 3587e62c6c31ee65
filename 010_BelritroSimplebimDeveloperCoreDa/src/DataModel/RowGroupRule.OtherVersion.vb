Imports Belritro.simplebim.Developer.Core.DataCube.Query
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports System.Collections.ObjectModel

' Members of RowGroupRule that nothing built calls (only the repeat ModelRowGroupCollection.vb reads rules), built on ModelRowQuery stream members defined nowhere: kept out of the build (README).

Namespace DataModel
Public Class RowGroupRule

    Friend Sub New(reader As StreamSectionReader, merge As Boolean, targetModel As Model)
        ' The read order must match Serialize: the flag first, then the query.
        _useAndLogic = reader.ReadBoolean
        _query = New ModelRowQuery(reader, merge, targetModel)
        TargetModelChangedHandler(targetModel)
    End Sub

    Friend Sub Serialize(writer As StreamSectionWriter)
        writer.WriteBoolean(_useAndLogic)
        If _query Is Nothing Then
            ' A missing query is written as a single integer 0 where the query data would go.
            writer.WriteInt32(0)
        Else
            _query.Serialize(writer)
        End If
    End Sub

End Class
End Namespace
