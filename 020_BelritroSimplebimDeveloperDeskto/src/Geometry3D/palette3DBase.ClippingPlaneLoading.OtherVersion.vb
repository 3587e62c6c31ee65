' Connects the 3D engine to the model and fills the bucket manager _bucketMngr from
' semicolon-separated configuration items. CheckAndCreateClassificationsOfBuckets creates buckets
' and gives them classifications, texts, identities and parameters, matching each list position to
' a bucket index. SetIdentitiesOfBuckets then sets display identities and colors, but it only
' affects buckets that already exist, so it has effect only after buckets have been created. Names
' in the lists are looked up in CurrentSession.DataCube, and a name that is not found does not
' change the bucket.
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

' Members of palette3DBase.ClippingPlaneLoading from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase

    ''' <summary>
    ''' ModelReady is set before the engine is reset. The engine is then readied, given the model,
    ''' switched on with SetOfEngine(True) and finally configured with the configured rendering
    ''' mode, so the configuration applies to an engine that already has the model attached.
    ''' </summary>
    Private Sub SetEngineToModel()
        ModelReady = True

        ResetOfEngine()
        Ready(Engine3D)
        AttachModel(Engine3D)

        SetOfEngine(True)

        ConfigureEngine3D(Engine3D, ConfigurationObject.RendereringMode)
    End Sub

    ''' <summary>
    ''' Creates or updates the buckets from the classifications, texts and identity of the configuration.
    ''' </summary>
    Private Sub CheckAndCreateClassificationsOfBuckets()

        Dim classificationPaths As String() = Nothing
        Dim values As String() = Nothing
        Dim bucket As Bucket3D = Nothing
        Dim classification As ClassificationBase

        ' Position i of the path list is bucket i; for example, "A;B" classifies bucket 0 with A
        ' and bucket 1 with B. An empty value splits into one empty path, which is looked up for
        ' bucket 0.
        If ConfigurationObject.ConfigurationItems.Contains(ModuleConstants.NAMEOF_Geometry3DItem) Then
            classificationPaths = ConfigurationObject.ConfigurationItems(ModuleConstants.NAMEOF_Geometry3DItem).Value.Split(";"c)

            If classificationPaths.Length > 0 Then
                For i As Integer = 0 To classificationPaths.Length - 1
                    If _bucketMngr.TryGetBucket(i, bucket) Then
                        classification = CurrentSession.DataCube.Classifications(classificationPaths(i))
                        If classification IsNot Nothing Then
                            bucket.Classification = classification
                        End If
                    Else
                        ' A new bucket is added to the manager only when its classification is
                        ' found; otherwise it is dropped, so later lists see no bucket at that
                        ' index. Only bucket 0 can be marked special here.
                        bucket = CreateBucket(i, False)
                        If i = 0 AndAlso _specialNumberOneBucket Then
                            bucket.IsSpecialBucket = True
                        End If
                        classification = CurrentSession.DataCube.Classifications(classificationPaths(i))
                        If classification IsNot Nothing Then
                            bucket.Classification = classification
                            _bucketMngr.AddBucket(bucket)
                        End If
                    End If
                Next
            End If
        End If

        ' Texts go by index onto buckets that already exist, including those just created above;
        ' entries past the last bucket are ignored.
        If ConfigurationObject.ConfigurationItems.Contains(ModuleConstants.NAMEOF_Geometry3DItemText) Then
            values = ConfigurationObject.ConfigurationItems(ModuleConstants.NAMEOF_Geometry3DItemText).Value.Split(";"c)

            If values.Length > 0 Then
                For i As Integer = 0 To values.Length - 1
                    If _bucketMngr.TryGetBucket(i, bucket) Then
                        bucket.Text = values(i)
                    End If
                Next
            End If
        End If

        Dim identity As IdentityBase = Nothing
        bucket = Nothing
        values = Nothing

        ' The first entry is the identity name and is looked up before the length check. With one
        ' entry, bucket 0 gets the identity (it is created and marked special if needed), and
        ' UpdateIdentityOfBuckets is then called with that identity. With more entries, every
        ' index gets the identity and later entries become parameters; for example, "Id;p1;p2"
        ' gives buckets 1 and 2 the parameters p1 and p2.
        If ConfigurationObject.ConfigurationItems.Contains(ModuleConstants.NAMEOF_SpecialAttributes) Then
            values = ConfigurationObject.ConfigurationItems(ModuleConstants.NAMEOF_SpecialAttributes).Value.Split(";"c)
            identity = CurrentSession.DataCube.Identities(values(0))

            If identity IsNot Nothing AndAlso values.Length > 0 Then
                If values.Length = 1 Then
                    If _bucketMngr.TryGetBucket(0, bucket) Then
                        bucket.Identity = identity
                    Else
                        bucket = CreateBucket(0, False)
                        If _specialNumberOneBucket Then
                            bucket.IsSpecialBucket = True
                        End If
                        bucket.Identity = identity
                        _bucketMngr.AddBucket(bucket)
                    End If

                    UpdateIdentityOfBuckets(identity)
                Else
                    For i As Integer = 0 To values.Length - 1
                        If _bucketMngr.TryGetBucket(i, bucket) Then
                            bucket.Identity = identity
                            If i <> 0 Then
                                bucket.Parameter = values(i)
                            End If
                        Else
                            bucket = CreateBucket(i, False)
                            bucket.Identity = identity
                            ' A bucket newly created at index 0 takes values(0), the identity
                            ' name, as its parameter unless _specialNumberOneBucket is set; an
                            ' existing bucket 0 keeps its parameter.
                            If i <> 0 OrElse Not _specialNumberOneBucket Then
                                bucket.Parameter = values(i)
                            End If
                            _bucketMngr.AddBucket(bucket)
                        End If
                    Next
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Sets the identities and the colors of the buckets from the configuration.
    ''' </summary>
    Private Sub SetIdentitiesOfBuckets()

        Dim identity As IdentityBase = Nothing
        Dim pair As String() = Nothing
        Dim classification As ClassificationBase = Nothing
        Dim bucket As Bucket3D = Nothing
        Dim colors As String() = Nothing
        Dim entries As String()
        Dim parentClassification As ClassificationBase

        ' With one entry, that identity becomes the DisplayIdentity of the bucket of each child of
        ' the manager's parent classification. With several entries, each one is a classification
        ' path and an identity name separated by a bar; for example, "A|X;B|Y" shows X on A's
        ' bucket and Y on B's.
        If ConfigurationObject.ConfigurationItems.Contains(ModuleConstants.NAMEOF_Geometry3DItemIdentity) Then
            entries = ConfigurationObject.ConfigurationItems(ModuleConstants.NAMEOF_Geometry3DItemIdentity).Value.Split(";"c)

            If entries.Length = 1 Then
                parentClassification = Nothing
                identity = CurrentSession.DataCube.Identities(entries(0))

                If _bucketMngr.TryGetParentClassification(parentClassification) AndAlso parentClassification.HasChildren Then
                    For Each childClassification As ClassificationBase In parentClassification.Children
                        If _bucketMngr.TryGetBucketForClassification(childClassification, bucket) AndAlso identity IsNot Nothing Then
                            bucket.DisplayIdentity = identity
                        End If
                    Next
                End If
            ElseIf entries.Length > 1 Then
                For i As Integer = 0 To entries.Length - 1
                    pair = entries(i).Split("|"c)
                    classification = CurrentSession.DataCube.Classifications(pair(0))

                    If classification IsNot Nothing AndAlso _bucketMngr.TryGetBucketForClassification(classification, bucket) Then
                        identity = CurrentSession.DataCube.Identities(pair(1))
                        If identity IsNot Nothing Then
                            bucket.DisplayIdentity = identity
                        End If
                    End If
                Next
            End If
        End If

        ' Colors are matched by index to existing buckets and stored as text in ColorText; entries
        ' without a bucket are ignored.
        If ConfigurationObject.ConfigurationItems.Contains(ModuleConstants.NAMEOF_Geometry3DItemColor) Then
            colors = ConfigurationObject.ConfigurationItems(ModuleConstants.NAMEOF_Geometry3DItemColor).Value.Split(";"c)

            If colors.Length > 0 Then
                For i As Integer = 0 To colors.Length - 1
                    If _bucketMngr.TryGetBucket(i, bucket) Then
                        bucket.ColorText = colors(i)
                    End If
                Next
            End If
        End If

    End Sub

End Class
End Namespace
