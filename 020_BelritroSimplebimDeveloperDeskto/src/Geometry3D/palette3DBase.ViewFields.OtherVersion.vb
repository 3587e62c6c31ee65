' Sets up and shows the buckets of the 3D palette from the module's Configuration.
' ApplyConfiguration turns configuration keys into fields, mostly from whether a key is present,
' and also sets the bucket type, mapping identity, renderer and default bucket name. showbuckets
' reads those fields to lay out the buckets, create titles and labels, refresh _bucketManager and
' then apply a saved viewport configuration, falling back to resetViewports. configureBuckets
' collects the rows of the tables named in "mappingID" and configures or clears the buckets from
' them.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.Matrix
Imports Belritro.Simplebim.Developer.Core.Units
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView.MappingManager
Imports Infragistics.Win.FormattedLinkLabel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core

' Members of palette3DBase.ViewFields from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase

    Private Sub configureBuckets()
        Dim mappingsTable As TableView = Nothing
        Dim keys As ActorKeyValueCollection
        Dim selection As New RowViewCollection()
        Dim rows As RowViewCollection = Nothing
        Dim bucketId As String = String.Empty
        Dim bucketsAsArray() As String = Nothing

        ' Ghosting is applied to the engine before any bucket is configured.
        If Ghosted Then
            _bucketManager.SetGhosted(Engine3D)
        End If

        If Configuration.Contains("mappingID") Then
            ' The value is a semicolon-separated list of table ids, e.g. "T1;T2" gives two
            ' lookups; an id that ModelView.Tables cannot find adds no rows.
            bucketsAsArray = Configuration("mappingID").Split(";"c)

            If bucketsAsArray.Length > 0 Then
                For i As Integer = 0 To bucketsAsArray.Length - 1
                    rows = Nothing
                    bucketId = bucketsAsArray(i)
                    mappingsTable = ModelView.Tables.Find(bucketId)
                    If mappingsTable IsNot Nothing Then
                        rows = New RowViewCollection(mappingsTable.Rows)
                    End If
                    If rows IsNot Nothing Then
                        selection.AddRange(rows)
                    End If
                Next
            End If

            bucketId = Configuration("mappingID")
            ' Buckets are configured from the actor keys of all collected rows; when no listed
            ' table gave any rows, the buckets are cleared instead. Without a "mappingID" key
            ' neither happens, but viewports and landing zone are still refreshed.
            If selection.Count > 0 Then
                keys = ModelView.GetActorKeys(selection)
                _bucketManager.ConfigureBuckets(Engine3D, keys)
            Else
                _bucketManager.ClearBuckets(Engine3D)
            End If
        End If

        refreshBucketViewports()
        refreshLandingZone()
    End Sub

    Private Sub showbuckets(aLoadVTBFiles As Boolean)
        Dim scale As LengthUnit
        Dim modelLengthUnit As LengthUnit
        Dim bucket As Bucket3D
        Dim bucketTypeName As String
        Dim bucketId As String
        Dim bucketsAsArray() As String

        ' Both checks show a message box and stop before any field is reset.
        If Engine3D Is Nothing Then
            MessageBox.Show("The 3D engine is not available.")
            Exit Sub
        End If

        If ModelView.IsEmpty Then
            MessageBox.Show("No model is loaded.")
            Exit Sub
        End If

        _selection = Nothing
        _currentView = Nothing

        ' _screenScale depends on a conversion between centimetres and the model's length unit;
        ' when GetFactor reports failure the scale is 0.0.
        modelLengthUnit = ModelView.DataModel.Units.LengthUnit
        scale = New LengthUnit(DimensionalUnitName.Centimeter)

        If GetFactor(Belritro.Simplebim.Developer.Core.Units.GetLengthUnit, scale, modelLengthUnit) Then
            _screenScale = GetSFactor(Belritro.Simplebim.Developer.Core.Units.GetLengthUnit, 500000, scale, modelLengthUnit)
        Else
            _screenScale = 0.0
        End If

        _numOfBuckets = 0
        _unloaded = False

        ' For CONTAINER buckets with _specialNumberOneBucket set, bucket 0 gets every model row
        ' before the buckets are arranged.
        If _bucketType = BucketType.CONTAINER AndAlso _specialNumberOneBucket Then
            bucket = Nothing
            If _bucketManager.TryGetBucket(0, bucket) Then
                bucket.AddRows(ModelView.AllRows, True)
            End If
        End If

        arrangeBuckets()

        If _showTitles Then
            createTitles()
            showTitlesInViewports()
        End If

        If _showLabels Then
            createLabels()
            showLabelsInViewports()
        End If

        GetColorsAndTransparencysFromModelView()

        ' A special bucket is added only with more than one viewport, CLASSIFICATIONCONTAINER as
        ' the configured bucket type and "specialBucket" among the semicolon-separated bucketId
        ' entries; the loop stops at the first match, so it is added once.
        If _numberOfViewports > 1 Then
            bucketTypeName = String.Empty
            If Configuration.TryGetValue("defaultBucketType", bucketTypeName) AndAlso bucketTypeName = "CLASSIFICATIONCONTAINER" Then
                bucketId = String.Empty
                bucketsAsArray = Nothing
                If Configuration.TryGetValue("bucketId", bucketId) Then
                    bucketsAsArray = bucketId.Split(";"c)
                    If bucketsAsArray.Length > 0 Then
                        For i As Integer = 0 To bucketsAsArray.Length - 1
                            If bucketsAsArray(i) = "specialBucket" Then
                                addSpecialBucket()
                                Exit For
                            End If
                        Next
                    End If
                End If
            End If
        End If

        ' Refresh runs after titles, labels, colours and any special bucket are in place, and
        ' before drag-and-drop titles and the saved configuration are applied.
        _bucketManager.Refresh(_bucketType, _showTitles, _showLabels, Engine3D, _labels, _labelsRight, _defaultBucketName, _specialBucketName, False)

        If _showDragAndDropTitles Then
            createDragAndDropTitles()
            showDragAndDropTitles()
        End If

        ' resetViewports runs only when no saved configuration was loaded.
        If Not LoadSavedViewportConfigurationFromModelViewRefresh() Then
            resetViewports()
        End If

        If aLoadVTBFiles Then
            Engine3D.LoadVTBFiles()
        End If
    End Sub

    ''' <summary>
    ''' Calculates module settings based on the configuration.
    ''' </summary>
    Private Sub ApplyConfiguration()
        ' Most flags depend on whether a key is present, not on its value, so a "titles" key with
        ' any value turns titles on. _bucketType and RendererType change only when their key
        ' exists; an unknown defaultBucketType keeps the previous _bucketType, and any
        ' renderertype value other than the one tested first selects Renderer.VTK.
        Dim mappingName As String
        Dim defaultBucketName As String

        If Configuration.Contains("showStatusBarButtons") Then
            _showStatusBarButtons = True
        Else
            _showStatusBarButtons = False
        End If

        ' _numberOfViewports is passed ByRef and changes only when "numOfBuckets" is present.
        loadNumOfbuckets(_numberOfViewports)

        If Configuration.Contains("titles") Then
            _showTitles = True
        Else
            _showTitles = False
        End If

        If Configuration.Contains("showLandingZone") Then
            _showLandingZone = True
        Else
            _showLandingZone = False
        End If

        If Configuration.Contains("showClassificationNameAsTitle") Then
            _showClassificationNameAsTitle = True
        Else
            _showClassificationNameAsTitle = False
        End If

        If Configuration.Contains("showDragAndDropBucketName") Then
            _showDragAndDropTitles = True
        Else
            _showDragAndDropTitles = False
        End If

        If Configuration.Contains("defaultBucketType") Then
            Select Case Configuration("defaultBucketType")
                Case "CLASSIFICATIONCONTAINER"
                    _bucketType = BucketType.CLASSIFICATIONCONTAINER
                Case "CONTAINER"
                    _bucketType = BucketType.CONTAINER
                Case "PROPERTYCONTAINER"
                    _bucketType = BucketType.PROPERTYCONTAINER
            End Select
        End If

        If Configuration.Contains("specialNumberOneBucket") Then
            _specialNumberOneBucket = True
        Else
            _specialNumberOneBucket = False
        End If

        If Configuration.Contains("keepSpecialBucketOnTheLeft") Then
            _keepSpecialBucketOntheLeft = True
        Else
            _keepSpecialBucketOntheLeft = False
        End If

        If Configuration.Contains("createClassificationsOntheFly") Then
            _createClassificationsOntheFly = True
        Else
            _createClassificationsOntheFly = False
        End If

        If Configuration.Contains("showLabels") Then
            _showLabels = True
        Else
            _showLabels = False
        End If

        mappingName = String.Empty
        If Configuration.Contains("defaultMappingID") Then
            mappingName = Configuration("defaultMappingID")
            _mappingID = ActiveDataCube.Schema.Identities.GetIdentity(mappingName)
        End If

        If Configuration.Contains("uniqueBuckets") Then
            _uniqueBuckets = True
        Else
            _uniqueBuckets = False
        End If

        ' The preview is switched off only when "landingZonePreview" is missing; its presence
        ' leaves the current state unchanged.
        If Not Configuration.Contains("landingZonePreview") Then
            setLandingZonePreviewOFF()
        End If

        'Renderer
        If Configuration.Contains("renderertype") Then
            If Configuration("renderertype") = "CADFASTER" Then
                RendererType = Renderer.CADFASTER
            Else
                RendererType = Renderer.VTK
            End If
        End If

        If Configuration.Contains("viewportLayout") Then
        End If

        ' _showTitleButtons is only set to True here, so without the key it keeps its previous
        ' value.
        If Configuration.Contains("showTitleButtons") Then
            _showTitleButtons = True
        End If

        defaultBucketName = String.Empty
        If Configuration.TryGetValue("defaultBucketName", defaultBucketName) Then
            _defaultBucketName = defaultBucketName
        End If
    End Sub

    ''' <summary>
    ''' Load number of buckets
    ''' </summary>
    ''' <param name="numOfBuckets">Number of buckets.</param>
    ''' <returns>Number of buckets was from configuration.</returns>
    Private Function loadNumOfbuckets(ByRef numOfBuckets As Integer) As Boolean
        Dim result As Integer = 0
        ' CInt parses the configured text, e.g. "4" gives 4, and non-numeric text raises
        ' InvalidCastException; the function returns True only when the key exists.
        If Configuration.Contains("numOfBuckets") Then
            numOfBuckets = CInt(Configuration("numOfBuckets"))
            Return True
        End If
        Return False
    End Function

End Class
End Namespace
