Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Commands
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification.IfcEntityClasses
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.Math.Vectors

' Members of BucketManager.7 from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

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

End Class
End Namespace
