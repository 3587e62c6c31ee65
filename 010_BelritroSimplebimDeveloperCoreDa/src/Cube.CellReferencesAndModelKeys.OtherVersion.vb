' Maps cell references to rows and writes the cube's model keys into a stream section. A model ID
' and a table ID are packed into a ReferenceValue, and its LongValue keys rowsByReference.
' CreateCellReference stores rows under that key, and ReadCellReference, GetCellReference and
' TryGetCellReference look them up by the same packing. OnModelAdded raises ModelAdded for a live
' cube.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization
Imports System.IO
Imports Belritro.simplebim.Developer.Core.DataCube.Collections

Partial Public NotInheritable Class Cube
    Implements Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry.IWithAppearance3D, IDisposable

    Friend Sub CreateCellReference(ByVal modelID As Integer, ByVal tableID As Integer, ByVal row As Belritro.simplebim.Developer.Core.DataCube.DataModel.Row)
        Dim r As Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues.ReferenceValue = New Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues.ReferenceValue(modelID, tableID)
        ' A later lookup finds this row only if it builds its ReferenceValue from the same modelID
        ' and tableID pair.
        Me.rowsByReference.Add(r.LongValue, row)
    End Sub

    Friend Function ReadCellReference(ByVal reader As Belritro.simplebim.Developer.Core.DataCube.Serialization.StreamSectionReader, ByVal hasGuids As Boolean, ByVal model As Belritro.simplebim.Developer.Core.DataCube.DataModel.Model) As Belritro.simplebim.Developer.Core.DataCube.DataModel.Row
        Dim tableID As Integer
        Dim identityID As Integer

        ' With hasGuids the first Int32 is passed through instanceIDsConvert. In either case it is
        ' read before the table ID, which keeps the reader in step with the section layout.
        If hasGuids Then
            identityID = Me.instanceIDsConvert(reader.ReadInt32)
        Else
            identityID = reader.ReadInt32
        End If

        tableID = reader.ReadInt32

        ' The lookup key comes from model.ID and the table ID just read.
        Dim r As Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues.ReferenceValue = New Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues.ReferenceValue(model.ID, tableID)
        Return rowsByReference.Item(r.LongValue)
    End Function

    ''' <summary>
    ''' A missing pair goes to rowsByReference.Item, while TryGetCellReference reports a miss as
    ''' False.
    ''' </summary>
    Friend Function GetCellReference(ByVal modelID As Integer, ByVal tableID As Integer) As Belritro.simplebim.Developer.Core.DataCube.DataModel.Row
        Dim r As New Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues.ReferenceValue(modelID, tableID)
        Return Me.rowsByReference.Item(r.LongValue)
    End Function

    Friend Function TryGetCellReference(ByVal modelID As Integer, ByVal tableID As Integer, ByRef row As Belritro.simplebim.Developer.Core.DataCube.DataModel.Row) As Boolean
        Dim r As New Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues.ReferenceValue(modelID, tableID)
        Return Me.rowsByReference.TryGetValue(r.LongValue, row)
    End Function

    Friend Sub WriteModelKeys(ByVal writer As System.IO.BinaryWriter)
        Using sectionWriter As New Belritro.simplebim.Developer.Core.DataCube.Serialization.StreamSectionWriter(4, Me, writer)
            ' Section layout: the pair count, then each pair as its Integer value followed by its
            ' String key, in the order modelKeys enumerates them.
            sectionWriter.Write(Me.modelKeys.Count)
            For Each pair As KeyValuePair(Of String, Integer) In Me.modelKeys
                sectionWriter.Write(pair.Value)
                sectionWriter.Write(pair.Key)
            Next
            sectionWriter.Close()
        End Using
    End Sub

    ''' <param name="modelKey">Key of the model involved in this event (new model, changed model or closed model)</param>
    Friend Sub OnModelAdded(ByVal modelKey As Identification.ModelKey)
        ' The loop body runs once, so each Exit Sub skips raising the event.
        Do
            If Me.disposed Then Exit Sub
            If Me.suppressChangedEvents Then Exit Sub

            RaiseEvent ModelAdded(Me, New Belritro.simplebim.Developer.Core.DataCube.DataModel.ModelEventArgs(modelKey))
        Loop Until True
    End Sub

End Class
