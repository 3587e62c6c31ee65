' Keeps 3D buckets keyed by integer bucket number and translates between those numbers and
' viewport slots, using the current page, the viewport count and whether one viewport is expanded.
' Buckets are added either in sequence or at the number a viewport currently shows, and
' TryGetBucket finds them by running a viewport through GetBucketNumber. TryGetViewport does the
' reverse and rejects slots outside 0 to the viewport count minus one. Both directions read the
' same page and expansion state, so Expand, Shrink and the page methods change what every later
' lookup returns. In special mode bucket 0 stays in viewport 0, and each page shows one bucket
' fewer than the viewport count. Unload disposes the buckets and drops the dictionary, after which
' members that touch it fail.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Geometry3D
    <CLSCompliant(False)>
    Partial Public Class BucketManager
#Region "Fields"

        Private _modelView As ModelView
        ''' <summary>
        ''' Keys are bucket numbers, and both add methods use Dictionary.Add, so a number already
        ''' taken through either path throws ArgumentException.
        ''' </summary>
        Private _buckets As Dictionary(Of Integer, Bucket3D)
        Private _page As Integer
        Private _firstPageNumber As Integer
        Private _expandedViewport As Integer
        Private _numberOfViewports As Integer
        Private _isExpanded As Boolean
        Private _specialNumberOneBucket As Boolean
        Private _keepSpecialNumberOneBucketOnLeft As Boolean
        Private _uniqueBuckets As Boolean
        ''' <summary>
        ''' Next key for AddNextBucket; it only counts up, so numbers freed by RemoveBucket are not
        ''' reused by that method.
        ''' </summary>
        Private _bucketPointer As Integer
        Private _mainAABB As AxisAlignedBoundingBox
        Private _uniqueBucketNumber As Integer

#End Region

#Region "Construct"

        ''' <summary>
        ''' Fields are first set to defaults and then overwritten from the arguments, so a new
        ''' manager starts on page 0 with nothing expanded.
        ''' </summary>
        Public Sub New(modelview As ModelView,
                       numberOfViewports As Integer,
                       specialNumberOneBucket As Boolean,
                       keepSpecialBucketOnLeft As Boolean,
                       uniqueBuckets As Boolean)
            _buckets = New Dictionary(Of Integer, Bucket3D)
            _page = 0
            _firstPageNumber = 1
            _expandedViewport = 0
            _numberOfViewports = 1
            _isExpanded = False
            _specialNumberOneBucket = False
            _keepSpecialNumberOneBucketOnLeft = True
            _uniqueBuckets = False
            _bucketPointer = 0
            _mainAABB = Nothing
            _modelView = modelview
            _numberOfViewports = numberOfViewports
            _specialNumberOneBucket = specialNumberOneBucket
            _keepSpecialNumberOneBucketOnLeft = keepSpecialBucketOnLeft
            _uniqueBuckets = uniqueBuckets
        End Sub

        Public Sub Unload()
            _modelView = Nothing
            If _buckets IsNot Nothing Then
                For Each bucket In _buckets.Values
                    DirectCast(bucket, IDisposable).Dispose()
                Next

                _buckets.Clear()
                ' After this, AddNextBucket, AddBucketToViewport, RemoveBucket, TryGetBucket,
                ' GetBucketCount and ReCalculatePage throw NullReferenceException.
                _buckets = Nothing
            End If
        End Sub

        Public Property NumberOfViewports() As Integer
            Get
                Return _numberOfViewports
            End Get
            Set(value As Integer)
                _numberOfViewports = value
            End Set
        End Property

#End Region

#Region "Buckets management"

        Public Sub AddNextBucket(bucket As Bucket3D)
            _buckets.Add(_bucketPointer, bucket)
            _bucketPointer += 1
        End Sub

        Public Sub AddBucketToViewport(viewport As Integer, bucket As Bucket3D)
            Dim bucketNumber As Integer = 0
            ' The key depends on the current page and expansion; for example, with 2 viewports on
            ' page 3, viewport 1 stores its bucket under key 7.
            bucketNumber = GetBucketNumber(viewport)
            _buckets.Add(bucketNumber, bucket)
        End Sub

        Public Sub RemoveBucket(bucket As Bucket3D, viewport As Integer)
            Dim bucketNumber As Integer = 0
            ' The key comes from the viewport and page, not from the bucket argument, so Remove
            ' may find nothing and return False while the bucket is still unloaded.
            bucketNumber = GetBucketNumber(viewport)
            _buckets.Remove(bucketNumber)
            bucket.Unload()
            bucket = Nothing
        End Sub











#End Region

#Region "To Viewport"

        Public Function GetBucketNumber(viewport As Integer) As Integer
            Dim bucketNumber As Integer
            Dim calculatedNumber As Integer
            ' In special mode the other viewports use page * (count - 1) + viewport; for example,
            ' 3 viewports, page 2 and viewport 1 give 2 * 3 + 1 - 2 = 5.
            If Me._specialNumberOneBucket Then
                If viewport = 0 AndAlso Not Me.IsExpanded() Then
                    bucketNumber = 0
                Else
                    calculatedNumber = (Me._page * Me._numberOfViewports) + viewport - Me._page
                    If Me.IsExpanded() Then
                        ' While expanded in special mode, the viewport argument is still used, not
                        ' _expandedViewport.
                        bucketNumber = calculatedNumber
                    ElseIf calculatedNumber = 0 Then
                        ' Outside expansion, bucket 0 is reached only through viewport 0, so a
                        ' computed 0 becomes -1.
                        bucketNumber = -1
                    Else
                        bucketNumber = calculatedNumber
                    End If
                End If
            Else
                If Me._isExpanded Then
                    ' The viewport argument is ignored here, so every slot maps to the expanded
                    ' viewport's bucket.
                    bucketNumber = (Me._page * Me._numberOfViewports) + Me._expandedViewport
                Else
                    bucketNumber = (Me._page * Me._numberOfViewports) + viewport
                End If
            End If

            Return bucketNumber
        End Function

        Public Function TryGetBucket(viewport As Integer, ByRef bucket As Bucket3D) As Boolean
            Dim foundBucketKey As Integer
            ' Only viewports at or above the count are rejected before the lookup, and a missing
            ' key leaves bucket as Nothing.
            If viewport < Me._numberOfViewports Then
                foundBucketKey = GetBucketNumber(viewport)
                If Me._buckets.TryGetValue(foundBucketKey, bucket) Then
                    Return True
                Else
                    Return False
                End If
            End If

            Return False
        End Function

        Public Function GetBucketCount() As Integer
            Return Me._buckets.Count
        End Function
#End Region

#Region "From Viewport"

        Public Function TryGetViewport(ByVal bucketNumber As Integer, ByRef viewport As Integer) As Boolean
            If Me._isExpanded Then
                ' While expanded, every bucket number maps to the expanded viewport, and the range
                ' check below still applies.
                viewport = Me._expandedViewport
            Else
                If Me._specialNumberOneBucket Then
                    If bucketNumber = 0 Then
                        viewport = 0
                    Else
                        ' This undoes the special formula; for example, with 3 viewports on page
                        ' 2, bucket 5 gives 5 - 6 + 2 = 1, and a result of 0 belongs to the pinned
                        ' bucket, so it becomes -1.
                        viewport = bucketNumber - Me._page * Me._numberOfViewports + Me._page
                        If viewport = 0 Then
                            viewport = -1
                        End If
                    End If
                Else
                    ' For example, with 2 viewports on page 3, bucket 7 gives 1, and bucket 5
                    ' gives -1, which the check below rejects.
                    viewport = bucketNumber - Me._page * Me._numberOfViewports
                End If
            End If

            If viewport < 0 OrElse viewport >= Me._numberOfViewports Then
                viewport = -1
                Return False
            Else
                Return True
            End If
        End Function

        Public Sub Expand(expandedViewport As Integer)
            Me._isExpanded = True
            Me._expandedViewport = expandedViewport
        End Sub

        Public Sub Shrink()
            ' Only the flag is cleared; _expandedViewport is read only while expanded.
            Me._isExpanded = False
        End Sub

#End Region

#Region "To bucket"


#Region "Pages"

        Public Function NextPage() As Boolean
            ' After the first call both fields are 1, and after the second both are 2, so
            ' _firstPageNumber then tracks _page.
            If Me._firstPageNumber < Me._page + 1 Then
                Me._firstPageNumber += 1
            End If
            Me._page += 1

            ' No bounds are checked, and the result is False only when the new page is 0, for
            ' example when stepping up from -1.
            If Me._page <> 0 Then
                Return True
            Else
                Return False
            End If
        End Function

        Public Function PreviousPage() As Boolean
            ' The page can go below 0; from page 0 it reaches -1 and returns True.
            Me._page -= 1

            If Me._page <> 0 Then
                Return True
            Else
                Return False
            End If
        End Function

        Public Function ReCalculatePage(ByVal bucketNumber As Integer) As Boolean
            ' The page is the one GetBucketNumber shows the bucket on. For example, bucket 7 is on
            ' page 7 \ 2 = 3 with 2 viewports, and in special mode with 3 viewports on page
            ' (7 - 1) \ 2 = 3.
            If Me._specialNumberOneBucket AndAlso Me._numberOfViewports > 1 Then
                Me._page = (bucketNumber - 1) \ (Me._numberOfViewports - 1)
            Else
                Me._page = bucketNumber \ Me._numberOfViewports
            End If
            ' Here / gives a Double and CInt rounds half to even, so 5 buckets on 2 viewports give
            ' CInt(2.5) + 1 = 3 and 7 buckets give CInt(3.5) + 1 = 5.
            Me._firstPageNumber = CInt(Me._buckets.Count / Me._numberOfViewports) + 1
            ' As with NextPage and PreviousPage, the result is False only on page 0.
            Return Me._page <> 0
        End Function

#End Region

#End Region

    End Class
End Namespace
