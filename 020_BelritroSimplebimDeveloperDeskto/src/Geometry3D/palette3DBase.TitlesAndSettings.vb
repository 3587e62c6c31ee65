' Resets a 3D palette so it can be reused, and manages its title labels and saved viewport
' configurations. ReUsePalette restores default flags, tears down all title labels through
' SetupTitles, then rebuilds buckets and viewports through GetBasicSetting before reapplying view
' state and toolbar settings from ConfigurationObject. Clipping-plane state and visible actor
' properties live in the shared _viewportsConfiguration dictionary. Teardown has to finish before
' the new BucketManager and viewports are built.
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Infragistics.Win.FormattedLinkLabel
Imports Belritro.Simplebim.Developer.Desktop.Ribbon
Imports Belritro.Simplebim.Developer.Core

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase
    Inherits UserControl
    Implements IWithRibbonTab
    Implements IWithModuleConfiguration

#Region "Members"

#Region "Public"
#End Region

    ''' <summary>
    ''' Title labels keyed by Integer; SetupTitles disposes them and sets each dictionary to
    ''' Nothing, so later readers must check for Nothing.
    ''' </summary>
    Private titles As Dictionary(Of Integer, UltraFormattedLinkLabel)
    Private classificationTitles As Dictionary(Of Integer, UltraFormattedLinkLabel)
    Private propertyTitles As Dictionary(Of Integer, UltraFormattedLinkLabel)

    Private _dataCubeKeyBucketManager As BucketManager

    Private _allActorKeyValuePairs As ActorKeyValueCollection
    Private _viewportsConfiguration As Dictionary(Of Integer, ViewportConfiguration)

    Private _savedConfigurationFromModel As Boolean
    Private _lastNumberOfViewports As Integer
    Private _numberOfSavedViewportConfigurations As Integer
#End Region

#Region "Methods"


    ''' <summary>
    ''' Despite its name, this only tears titles down; building them happens elsewhere. Handlers are
    ''' detached and each label is removed from Controls before Dispose, so removed labels no longer
    ''' hold delegates into this palette. Only labels in titles also carry EditorButtonClick and
    ''' Click handlers.
    ''' </summary>
    Private Sub SetupTitles()
        If titles IsNot Nothing Then
            For Each titleLabel As UltraFormattedLinkLabel In titles.Values
                RemoveHandler titleLabel.MouseDown, AddressOf Title_MouseDown
                RemoveHandler titleLabel.MouseMove, AddressOf Title_MouseMove
                RemoveHandler titleLabel.MouseUp, AddressOf Title_MouseUp
                RemoveHandler titleLabel.DragOver, AddressOf Title_DragOver
                RemoveHandler titleLabel.DragDrop, AddressOf Title_DragDrop
                RemoveHandler titleLabel.EditorButtonClick, AddressOf Title_EditorButtonClick
                RemoveHandler titleLabel.Click, AddressOf Title_Click
                Controls.Remove(titleLabel)
                titleLabel.Dispose()
                ' This clears only the loop variable; the dictionary entries are dropped by Clear
                ' below.
                titleLabel = Nothing
            Next
            titles.Clear()
            titles = Nothing
        End If

        If propertyTitles IsNot Nothing Then
            For Each titleLabel As UltraFormattedLinkLabel In propertyTitles.Values
                RemoveHandler titleLabel.MouseDown, AddressOf Title_MouseDown
                RemoveHandler titleLabel.MouseMove, AddressOf Title_MouseMove
                RemoveHandler titleLabel.MouseUp, AddressOf Title_MouseUp
                RemoveHandler titleLabel.DragOver, AddressOf Title_DragOver
                RemoveHandler titleLabel.DragDrop, AddressOf Title_DragDrop
                Controls.Remove(titleLabel)
                titleLabel.Dispose()
                titleLabel = Nothing
            Next
            propertyTitles.Clear()
            propertyTitles = Nothing
        End If

        If classificationTitles IsNot Nothing Then
            For Each titleLabel As UltraFormattedLinkLabel In classificationTitles.Values
                RemoveHandler titleLabel.MouseDown, AddressOf Title_MouseDown
                RemoveHandler titleLabel.MouseMove, AddressOf Title_MouseMove
                RemoveHandler titleLabel.MouseUp, AddressOf Title_MouseUp
                RemoveHandler titleLabel.DragOver, AddressOf Title_DragOver
                RemoveHandler titleLabel.DragDrop, AddressOf Title_DragDrop
                Controls.Remove(titleLabel)
                titleLabel.Dispose()
                titleLabel = Nothing
            Next
            classificationTitles.Clear()
            classificationTitles = Nothing
        End If
    End Sub

#Region "IWithModuleConfiguration"
    ''' <summary>
    ''' Property-bucket state; ReUsePalette resets all four fields to their empty values.
    ''' </summary>
    Private _propertyDefiningBucketStructure As IdentityBase
    Private _propertyValuesCountOld As Integer
    Private _propertyValuesCountNew As Integer
    Private _propertyHasChanged As Boolean

#End Region

    ''' <summary>
    ''' Removes old viewports, starts an empty actor key/value collection, and builds a new
    ''' BucketManager from the current viewport count and bucket flags.
    ''' </summary>
    Private Sub GetBasicSetting()
        Dim viewportLoop As Integer
        RemoveViewports()
        _allActorKeyValuePairs = New ActorKeyValueCollection
        bucketManager = New BucketManager(ModelView, _numberOfViewports, _specialNumberOneBucket, _keepSpecialBucketOntheLeft, _uniqueBuckets)
        Dim specialbucket As Bucket3D = Nothing
        Select Case _bucketType
            Case BucketType.CONTAINER
                ' Only CONTAINER fills buckets here, one per viewport: with 3 viewports, buckets
                ' 0, 1 and 2 are added in order. The other two bucket types add none in this
                ' method.
                For viewportLoop = 0 To _numberOfViewports - 1
                    specialbucket = RetrieveBucket3D(viewportLoop, False)
                    bucketManager.AddNextBucket(specialbucket)
                    ' When the special first bucket is on, only bucket 0 gets a drag-and-drop
                    ' title.
                    If _specialNumberOneBucket AndAlso viewportLoop = 0 Then
                        specialbucket.ShowDragAndDropTitle = True
                    End If
                Next
            Case BucketType.CLASSIFICATIONCONTAINER
            Case BucketType.PROPERTYCONTAINER
        End Select

        ' Runs after the buckets exist, so viewports, titles and layout are built from the new
        ' BucketManager.
        SetupViewports()
        SetupViewportTitles()
        ArrangeViewports()
        If _showStatusBarButtons Then
            showStatusbarButtons()
        Else
            hideStatusbarButtons()
        End If
    End Sub

    Public Sub ReUsePalette()
        ' ConfigurationObject is reinitialized only when its Name is non-empty.
        If Not String.Equals(ConfigurationObject.Name, "") Then
            InitializeConfigurationObject()
        End If
        ' Defaults: one container-type viewport with the landing zone shown, every other option
        ' off.
        ModelReady = False
        _showStatusBarButtons = False
        _numberOfViewports = 1
        _uniqueBuckets = False
        _showTitles = False
        _showLandingZone = True
        _showClassificationNameAsTitle = False
        _showDragAndDropTitles = False
        _createClassificationsOntheFly = False
        _specialNumberOneBucket = False
        _keepSpecialBucketOntheLeft = False
        _bucketType = BucketType.CONTAINER
        _showLabels = False
        bucketManager = Nothing
        SetupTitles()
        _propertyDefiningBucketStructure = Nothing
        bucketManager = Nothing
        _propertyValuesCountOld = 0
        _propertyValuesCountNew = 0
        _propertyHasChanged = False
        ' Clears the viewport host so GetBasicSetting starts from an empty surface.
        ViewportHost.Controls.Clear()
        GetBasicSetting()
        ' Records the count after the rebuild, 1 under these defaults, and resets the
        ' saved-configuration count to zero.
        _lastNumberOfViewports = _numberOfViewports
        _numberOfSavedViewportConfigurations = 0
        ' SaveControl is sized to the viewport count before it loads the saved view state.
        SaveControl.SetupNumberOfViewports(_numberOfViewports)
        SaveControl.LoadState(ConfigurationObject.ViewState)
        Toolbar.ApplySettings(ConfigurationObject.ToolbarSettings)
        SetupViewportLayout()
        ' Linking is skipped for a single viewport.
        If _numberOfViewports > 1 Then
            LinkViewports()
        End If

    End Sub

#Region "ClippingPlanes"
    ''' <summary>
    ''' Retrieves the viewport configurations from the model view and sets the clipping planes state on each of them
    ''' </summary>
    ''' <param name="clippingPlanesOn"></param>

    Protected Sub SaveClippingPlanesToViewportConfiguration(ByVal clippingPlanesOn As Boolean)
        ' The dictionary is created on first use and then filled by bucketManager, which must not
        ' be Nothing here. The flag is written only when that retrieval returns True.
        If _viewportsConfiguration Is Nothing Then
            _viewportsConfiguration = New Dictionary(Of Integer, ViewportConfiguration)
        End If
        If bucketManager.RetrieveViewportConfigurationFromModelview(_viewportsConfiguration) Then
            For Each Viewportconfiguration In _viewportsConfiguration.Values
                Viewportconfiguration.ClippingPlanesOn = clippingPlanesOn
            Next
        End If
    End Sub


#End Region

    ''' <summary>
    ''' Keeps every configuration entry but clears its visible actor properties; does nothing if no
    ''' configuration has been retrieved yet.
    ''' </summary>
    Protected Sub EmptyVisibleObjectsFromViewportConfigurations()
        If _viewportsConfiguration IsNot Nothing Then
            For Each Viewportconfiguration In _viewportsConfiguration.Values
                Viewportconfiguration.VisibleActorProperties = Nothing
            Next
        End If
    End Sub

#End Region


End Class
End Namespace
