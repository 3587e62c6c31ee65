Imports System.ComponentModel
Imports System.Drawing.Design
Imports Infragistics.Win.FormattedLinkLabel
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Parsing
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Desktop.Geometry3D.palette3DBase

Namespace Geometry3D

    ''' <summary>
    ''' Handles the buckets (separate classes created based on a variable).
    '''   
    ''' </summary>
    Partial Public Class BucketManager

#Region "Class fields and properties"

        Private DisplayOnlySpecialBucket As Boolean

        Private DisplayMode As Boolean

        Private AllowEdit As Boolean

#End Region

        Public Sub Refresh(bucketType As palette3DBase.BucketType, showTitles As Boolean, showLabels As Boolean, engine As I3DComponent, titles As Dictionary(Of Integer, UltraFormattedLinkLabel), labels As Dictionary(Of Integer, UltraFormattedLinkLabel), defaultBucketName As String, specialBucketName As String, render As Boolean)
            Dim bucket As Bucket3D = Nothing
            Dim viewport As Integer = -1
            Dim isVisible As Boolean = False
            Dim rows As New RowViewCollection()

            If bucketType = palette3DBase.BucketType.PROPERTYCONTAINER OrElse bucketType = palette3DBase.BucketType.CLASSIFICATIONCONTAINER Then
                ' Runs once before the loop, while viewport still holds -1.
                engine.hideAll(viewport)
            End If

            If bucketType = palette3DBase.BucketType.CLASSIFICATIONCONTAINER Then
                ' The filtered rows are read once and shared by every bucket in this refresh.
                rows = _modelView.FilteredInMotherRows
            End If

            For i As Integer = 0 To NumberOfViewports - 1
                If TryGetBucket(i, bucket) Then
                    ' When the bucket has no viewport, viewport keeps its value from the previous
                    ' iteration. The title writes below check isVisible before indexing
                    ' titles(viewport).
                    If TryGetViewport(bucket.BucketNumber, viewport) Then
                        engine.setActiveViewPort(viewport)
                        isVisible = True
                    Else
                        isVisible = False
                    End If

                    Select Case bucketType
                        Case palette3DBase.BucketType.CONTAINER
                            ' In DisplayMode the special flag goes only to viewport 0. Otherwise
                            ' it goes only to the viewport that holds the special bucket. Every
                            ' other bucket gets False.
                            If DisplayOnlySpecialBucket Then
                                If DisplayMode Then
                                    If viewport = 0 Then
                                        bucket.UpdateFromModelview(isVisible, DisplayOnlySpecialBucket, AllowEdit)
                                    Else
                                        bucket.UpdateFromModelview(isVisible, False, AllowEdit)
                                    End If
                                Else
                                    Dim specialViewport As Integer = 0

                                    If TryGetSpecialBucketViewport(specialViewport) Then
                                        If viewport = specialViewport Then
                                            bucket.UpdateFromModelview(isVisible, DisplayOnlySpecialBucket, AllowEdit)
                                        Else
                                            bucket.UpdateFromModelview(isVisible, False, AllowEdit)
                                        End If
                                    Else
                                        bucket.UpdateFromModelview(isVisible, False, AllowEdit)
                                    End If
                                End If
                            Else
                                bucket.UpdateFromModelview(isVisible, False, AllowEdit)
                            End If

                            If showTitles Then
                                If isVisible Then
                                    ' Titles are keyed by viewport number, while labels are keyed
                                    ' by the loop index i.
                                    titles(viewport).Text = bucket.Name
                                End If
                            End If

                        Case palette3DBase.BucketType.CLASSIFICATIONCONTAINER
                            If DisplayOnlySpecialBucket Then
                                If DisplayMode Then
                                    If viewport = 0 Then
                                        bucket.FillBucketsBasedOnClassifications(isVisible, True, rows)
                                    Else
                                        bucket.FillBucketsBasedOnClassifications(isVisible, False, rows)
                                    End If
                                Else
                                    Dim specialViewport As Integer = 0

                                    If TryGetSpecialBucketViewport(specialViewport) Then
                                        If viewport = specialViewport Then
                                            bucket.FillBucketsBasedOnClassifications(isVisible, True, rows)
                                        Else
                                            bucket.FillBucketsBasedOnClassifications(isVisible, False, rows)
                                        End If
                                    Else
                                        bucket.FillBucketsBasedOnClassifications(isVisible, False, rows)
                                    End If
                                End If
                            Else
                                bucket.FillBucketsBasedOnClassifications(isVisible, False, rows)
                            End If

                            If bucket.HasClassification() Then
                                If showTitles Then
                                    If isVisible Then
                                        bucket.Name = bucket.ClassificationName
                                        titles(viewport).Text = bucket.Name
                                    End If
                                End If
                            End If

                        Case palette3DBase.BucketType.PROPERTYCONTAINER
                            If bucket.IsSpecialBucket Then
                                bucket.Reset()
                                engine.setActiveViewPort(viewport)
                                ' Reset runs before GetNoValueCullingRows, which checks every
                                ' bucket including this one. The special bucket then holds the
                                ' actors of rows that no bucket contains.
                                bucket.AddToBucket(_modelView.GetActorsReferencedByRows(GetNoValueCullingRows()), True)
                            Else
                                bucket.FillBucketsBasedOnProperty(isVisible)
                            End If

                            If showTitles Then
                                If isVisible Then
                                    If bucket.IsSpecialBucket Then
                                        bucket.Name = specialBucketName
                                        titles(viewport).Text = bucket.Name
                                    ElseIf bucket.HasCullingIdentityAndValue() Then
                                        ' Non-special buckets are renamed only when they have both
                                        ' a culling identity and a value. Otherwise the previous
                                        ' title stays.
                                        bucket.Name = bucket.CullingValue
                                        titles(viewport).Text = bucket.Name
                                    End If
                                End If
                            End If

                    End Select

                    If showLabels Then
                        labels(i).Text = bucket.GetLabelPropertyValueString()
                    End If
                Else
                    ' A viewport without a bucket is shown with an empty actor set. Its title is
                    ' replaced only when a default name is given.
                    engine.setActiveViewPort(i)
                    engine.setVisibility(New ActorKeyValueCollection())

                    If showTitles AndAlso Not String.IsNullOrEmpty(defaultBucketName) Then
                        titles(i).Text = defaultBucketName
                    End If

                    If showLabels Then
                        labels(i).Text = String.Empty
                    End If
                End If
            Next

            ' Passing render False lets the caller refresh the engine once after several updates.
            If render Then
                engine.refresh()
            End If
        End Sub

        ''' <summary>
        ''' Returns filtered mother rows outside the excluded tables that no bucket contains. With
        ''' no buckets, every such row is returned. The cost grows with rows times buckets.
        ''' </summary>
        Public Function GetNoValueCullingRows() As RowViewCollection
            Dim rows As New RowViewCollection()

            For Each rowView As RowView In _modelView.FilteredInMotherRows
                Dim hasNoValue As Boolean

                hasNoValue = True

                If Not IsExcludedTable(rowView) Then
                    For Each bucket As Bucket3D In _buckets.Values
                        If bucket.ContainsRow(rowView) Then
                            hasNoValue = False
                            Exit For
                        End If
                    Next

                    If hasNoValue Then
                        rows.Add(rowView)
                    End If
                End If
            Next

            Return rows
        End Function

        Private Function IsExcludedTable(rowView As RowView) As Boolean
            Dim tableView As TableView = Nothing

            tableView = rowView.Table

            If String.Equals(tableView.Name, "") OrElse String.Equals(tableView.Name, "") OrElse String.Equals(tableView.Name, "") OrElse String.Equals(tableView.Name, "") Then
                Return True
            End If

            Return False
        End Function

        Public Sub UpdateLabels(engine As I3DComponent, labels As Dictionary(Of Integer, UltraFormattedLinkLabel))
            Dim bucket As Bucket3D = Nothing

            For i As Integer = 0 To _NumberOfViewports - 1
                If TryGetBucket(i, bucket) Then
                    ' Viewports without a bucket get an empty label, so stale text is cleared.
                    labels(i).Text = bucket.GetLabelPropertyValueString()
                Else
                    labels(i).Text = String.Empty
                End If
            Next
        End Sub

        Public Function IsExpanded() As Boolean
            ' Only a single viewport counts as expanded.
            If _NumberOfViewports = 1 Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Buckets without a culling identity and value are ignored, so this returns True when no
        ''' bucket has one.
        ''' </summary>
        Public Function IsUniqueCullingValue(value As String) As Boolean
            For Each bucket As Bucket3D In _buckets.Values
                If bucket.HasCullingIdentityAndValue() AndAlso bucket.CullingValue = value Then
                    Return False
                End If
            Next

            Return True
        End Function



#Region "buckets access"

        ''' <summary>
        ''' Returns the first special bucket in dictionary order.
        ''' </summary>
        Public Function TryFindSpecialBucket(ByRef specialBucket As Bucket3D) As Boolean
            For Each bucket As Bucket3D In _buckets.Values
                If bucket.IsSpecialBucket Then
                    specialBucket = bucket
                    Return True
                End If
            Next

            Return False
        End Function

        ''' <summary>
        ''' Returns the lowest viewport index holding a special bucket. viewport is left unchanged
        ''' when none is found.
        ''' </summary>
        Public Function TryGetSpecialBucketViewport(ByRef viewport As Integer) As Boolean
            Dim bucket As Bucket3D
            Dim upperBound As Integer

            bucket = Nothing

            upperBound = _NumberOfViewports - 1

            Dim i As Integer = 0

            While i <= upperBound
                If Me.TryGetBucket(i, bucket) AndAlso bucket.IsSpecialBucket Then
                    viewport = i
                    Return True
                End If

                i += 1
            End While

            Return False
        End Function

#End Region

    End Class

End Namespace
