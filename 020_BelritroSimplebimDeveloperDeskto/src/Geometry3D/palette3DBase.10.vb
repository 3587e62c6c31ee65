Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.Matrix
Imports Belritro.Simplebim.Developer.Core.Units
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView.MappingManager
Imports Infragistics.Win.FormattedLinkLabel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Name of the special bucket.
    ''' </summary>
    Private _specialBucketName As String



    ''' <summary>
    ''' Labels for each viewports - right.
    ''' </summary>
    Private _labelsRight As Dictionary(Of Integer, UltraFormattedLinkLabel)

    ''' <summary>
    ''' Current selection.
    ''' </summary>
    Private _selection As RowViewCollection

    ''' <summary>
    ''' Default mapping ID
    ''' </summary>
    Private _mappingID As IdentityBase

    ''' <summary>
    ''' Number of buckets.
    ''' </summary>
    Private _numOfBuckets As Integer

    ''' <summary>
    ''' Current view
    ''' </summary>
    Private _currentView As RowView


    ''' <summary>
    ''' Scaling factor - from model space to screen display.
    ''' </summary>
    Private _screenScale As Double

    ''' <summary>
    ''' Calculates module settings based on the configuration.
    ''' </summary>
    Private Sub ApplyConfiguration()
        Dim mappingName As String
        Dim defaultBucketName As String

        ' Every Boolean setting here is switched on by the key's presence alone; its value is
        ' never read, so any value, even "false", enables it.
        If Configuration.Contains("showStatusBarButtons") Then
            _showStatusBarButtons = True
        Else
            _showStatusBarButtons = False
        End If

        ' The configured numOfBuckets is written straight into _numberOfViewports through the
        ' ByRef argument; when the key is absent, _numberOfViewports keeps its previous value and
        ' the returned flag is ignored.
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

        ' An unrecognised value, like a missing key, leaves _bucketType as it was.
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

        ' The preview is only switched off here; having the key does not switch it on.
        If Not Configuration.Contains("landingZonePreview") Then
            setLandingZonePreviewOFF()
        End If

        'Renderer
        If Configuration.Contains("renderertype") Then
            ' Any value other than CADFASTER selects VTK; without the key the current RendererType
            ' is kept.
            If Configuration("renderertype") = "CADFASTER" Then
                RendererType = Renderer.CADFASTER
            Else
                RendererType = Renderer.VTK
            End If
        End If

        If Configuration.Contains("viewportLayout") Then
        End If

        ' This flag is only ever set to True here and never cleared, so it stays on even if the
        ' key is later removed.
        If Configuration.Contains("showTitleButtons") Then
            _showTitleButtons = True
        End If

        defaultBucketName = String.Empty
        ' Without the key, _defaultBucketName keeps its previous value rather than becoming empty.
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
        If Configuration.Contains("numOfBuckets") Then
            ' CInt throws when the setting is not numeric text, which aborts the whole
            ' configuration pass.
            numOfBuckets = CInt(Configuration("numOfBuckets"))
            Return True
        End If
        Return False
    End Function

End Class
End Namespace
