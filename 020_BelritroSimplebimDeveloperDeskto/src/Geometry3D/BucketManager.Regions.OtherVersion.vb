Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Commands
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification.IfcEntityClasses
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.Math.Vectors

' Members of BucketManager.Regions from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public Class BucketManager

  ''' <summary>
  ''' Classify the given RowView sequence with the given classification
  ''' </summary>
  Public Sub ClassifyRows(ByVal rows As RowViewCollection,
                           ByVal classification As ClassificationBase)

    ' If the classification or the rows are Nothing, no command is queued and no error is raised.
    If classification IsNot Nothing AndAlso rows IsNot Nothing Then
      Dim addClassificationCommand As AddRowViewClassification = New AddRowViewClassification(rows, classification)
      '' Send classification commands
      CommandManager.Instance.AddCommand(_modelView, addClassificationCommand)
    End If
  End Sub

  ''' <summary>
  ''' Returns True only when the bucket with key 0 exists and is a classification bucket. On False,
  ''' parentClassification is left as the caller passed it.
  ''' </summary>
  Public Function TryGetParentClassification(ByRef parentClassification As ClassificationBase) As Boolean

    Dim BucketManagerFound As Boolean
    Dim _bucket As Bucket3D = Nothing
    If Me.TryGetBucket(0, _bucket) Then
      If _bucket.IsClassificationBucket Then
        parentClassification = _bucket.Key_for_Classification_Bucket
        BucketManagerFound = True
      Else
        BucketManagerFound = False
      End If
    Else
      BucketManagerFound = False
    End If
    Return BucketManagerFound

  End Function

  ''' <summary>
  ''' Returns True only when the bucket with key 0 exists and is a parent bucket. On False,
  ''' parentPropertyIdentity is left as the caller passed it.
  ''' </summary>
  Public Function TryGetParentCullingPropertyIdentity(ByRef parentPropertyIdentity As IdentityBase) As Boolean
    Dim BucketManagerFound As Boolean
    Dim _bucket As Bucket3D = Nothing
    If Me.TryGetBucket(0, _bucket) Then
      If _bucket.IsParentBucket Then
        parentPropertyIdentity = _bucket.Key_for_Culling_Parent_Bucket
        BucketManagerFound = True
      Else
        BucketManagerFound = False
      End If
    Else
      BucketManagerFound = False
    End If

    Return BucketManagerFound
  End Function

  ''' <summary>
  ''' Remove the classification for all bucket row ViewObjects
  ''' </summary>
  ''' <param name="rows">The rows to remove the classification from</param>
  ''' <param name="classification">The target classification</param>
  ''' <param name="uniqueBuckets">If True and no drop bucket is given: remove the classifications of all other classification buckets from the matching rows</param>
  ''' <param name="doDropBucket">If not nothing: remove the classification of this bucket from the matching rows</param>
  ''' <param name="removeChildClassifications">If True: remove the child classifications also</param>
  Public Sub RemoveClassifications(ByVal rows As RowViewCollection,
                                   ByVal classification As ClassificationBase,
                                   ByVal uniqueBuckets As Boolean,
                                   ByVal doDropBucket As Bucket3D,
                                   ByVal removeChildClassifications As Boolean)

    Dim noMatchRows As Dictionary(Of TableView, RowViewCollection)

    noMatchRows = New Dictionary(Of TableView, RowViewCollection)
    Dim dictionaryClassificationReduceds As Dictionary(Of ClassificationBase, RowViewCollection) = New Dictionary(Of ClassificationBase, RowViewCollection)
    Dim refClassification As ClassificationBase = Nothing

    For Each rv As RowView In rows
      If Not noMatchRows.ContainsKey(rv.Table) Then
        noMatchRows.Add(rv.Table, New RowViewCollection)
      End If
      noMatchRows(rv.Table).Add(rv)
    Next

    ' Rows are grouped per TableView so that IsRowClassified is always asked on the table that
    ' owns the row.
    For Each table As TableView In noMatchRows.Keys
      '' if no dropbucket given then take the classification buckets else the doDropBucket
      If doDropBucket Is Nothing Then
        If uniqueBuckets Then
          For Each bucket As Bucket3D In _buckets.Values
            If Not bucket.IsClassificationBucket Then Continue For
            refClassification = bucket.Key_for_Classification_Bucket
            ' The bucket of the target classification is skipped, so the target classification
            ' stays on the rows while those of every other classification bucket are removed.
            If Object.Equals(refClassification, classification) Then Continue For
            Dim noMatch As RowViewCollection = New RowViewCollection
            For Each rv As RowView In noMatchRows(table)
              If table.Table.IsRowClassified(refClassification, rv) Then
                noMatch.Add(rv)
              End If

              If removeChildClassifications AndAlso refClassification.ContainsChildren Then
                '' remove children classifications also
                For Each childClassification As ClassificationBase In refClassification.Children
                  If table.Table.IsRowClassified(childClassification, rv) Then
                    noMatch.Add(rv)
                  End If
                Next
              End If
            Next
            If noMatch.Count > 0 Then
              dictionaryClassificationReduceds(bucket.Key_for_Classification_Bucket) = noMatch

              If removeChildClassifications AndAlso refClassification.ContainsChildren Then
                '' remove children classifications also
                For Each childClassification As ClassificationBase In refClassification.Children
                  ' Each child gets the same row set as its parent. A row that only had the
                  ' parent, or only one child, is still sent in the remove command for every
                  ' child.
                  dictionaryClassificationReduceds(childClassification) = noMatch
                Next
              End If

            End If
          Next ' bucket


          ' Commands are queued one per classification key, so a classification reached both as a
          ' bucket key and as a child gets a single command.
          For Each c As ClassificationBase In dictionaryClassificationReduceds.Keys
            Dim removeCommand As RemoveRowViewClassification = New RemoveRowViewClassification(dictionaryClassificationReduceds(c), c)
            '' Send classification commands
            CommandManager.Instance.AddCommand(_modelView, removeCommand)
          Next ' next classification
        Else
          ' With no drop bucket and uniqueBuckets False, the whole method returns here and no
          ' classification is removed from any table.
          Return
        End If

      Else ''we are only removing classifications from bucket that are explicitly given
        ' A drop bucket that is not a classification bucket removes nothing.
        If doDropBucket IsNot Nothing AndAlso doDropBucket.IsClassificationBucket Then
          Dim classifiedRows As New RowViewCollection
          For Each rv As RowView In noMatchRows(table)
            refClassification = doDropBucket.Key_for_Classification_Bucket
            If table.Table.IsRowClassified(doDropBucket.Key_for_Classification_Bucket, rv) Then
              classifiedRows.Add(rv)
            End If
            If removeChildClassifications AndAlso refClassification.ContainsChildren Then
              '' remove children classifications also
              For Each childClassification As ClassificationBase In refClassification.Children
                If table.Table.IsRowClassified(childClassification, rv) Then
                  classifiedRows.Add(rv)
                End If
              Next
            End If
          Next
          If classifiedRows.Count > 0 Then
            ' The parent classification is removed first, then each child is removed from the same
            ' rows, whichever of them matched.
            Dim removeCommand As RemoveRowViewClassification = New RemoveRowViewClassification(classifiedRows, refClassification)
            '' Send commands
            CommandManager.Instance.AddCommand(_modelView, removeCommand)
            If removeChildClassifications AndAlso refClassification.ContainsChildren Then
              '' remove children classifications also
              For Each childClassification As ClassificationBase In refClassification.Children
                removeCommand = New RemoveRowViewClassification(classifiedRows, childClassification)
                '' Send child commands
                CommandManager.Instance.AddCommand(_modelView, removeCommand)
              Next
            End If
          End If

        End If
      End If
    Next ' table


  End Sub

End Class
End Namespace
