' Keeps per-classification reference counts for columns and for row views in two dictionaries
' keyed by classification id. Increments add an id at 1 or raise its count; decrements lower it
' and remove the id at zero, so a present key means at least one holder.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.Query

' Members of ModelView.Lorrevan that nothing calls: row and column classification counters kept in fields nothing
' allocates; the callers count through IncreaseClassificationCounter/IncreaseColumnClassificationCounter
' (ModelView.RowEventsAndCounters.vb), whose dictionaries HasClassifiedRows/HasClassifiedColumns read. Kept out of the build (README).

Namespace DataModelView
Partial Public MustInherit Class ModelView

        ''' <summary>
        ''' Classification id -&gt; number of row views classified under it; an id is present only
        ''' while its count is at least 1.
        ''' </summary>
        Private _classifiedRowViewCounts As Dictionary(Of Integer, Integer)
        Private _classificationColumnCounts As Dictionary(Of Integer, Integer)

        ''' <summary>
        ''' Example: two increments then one decrement of id 5 leave 5 -&gt; 1; a second decrement
        ''' removes 5.
        ''' </summary>
        Friend Sub IncrementClassificationColumnCount(ByVal classificationId As Integer)
            If Me._classificationColumnCounts.ContainsKey(classificationId) Then
                Me._classificationColumnCounts(classificationId) += 1
            Else
                Me._classificationColumnCounts.Add(classificationId, 1)
            End If
        End Sub

        Friend Sub DecrementClassificationColumnCount(ByVal classificationId As Integer)
            ' Decrementing an unknown id does nothing, so a count never goes to zero or below.
            If Not Me._classificationColumnCounts.ContainsKey(classificationId) Then Return

            ' Removing at 1 instead of storing 0 keeps ContainsKey equal to "count above zero".
            If Me._classificationColumnCounts(classificationId) = 1 Then
                Me._classificationColumnCounts.Remove(classificationId)
            Else
                Me._classificationColumnCounts(classificationId) -= 1
            End If
        End Sub


        Friend Sub IncrementClassifiedRowView(ByVal classificationId As Integer)
            If Me._classifiedRowViewCounts.ContainsKey(classificationId) Then
                Me._classifiedRowViewCounts(classificationId) += 1
            Else
                Me._classifiedRowViewCounts.Add(classificationId, 1)
            End If
        End Sub

        ''' <summary>
        ''' Same counting rule as the column decrement, applied to row-view counts.
        ''' </summary>
        Friend Sub DecrementClassifiedRowView(ByVal classificationId As Integer)
            If Not Me._classifiedRowViewCounts.ContainsKey(classificationId) Then Return

            If Me._classifiedRowViewCounts(classificationId) = 1 Then
                Me._classifiedRowViewCounts.Remove(classificationId)
            Else
                Me._classifiedRowViewCounts(classificationId) -= 1
            End If
        End Sub

End Class
End Namespace
