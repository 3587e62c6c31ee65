' Connects the 3D viewport buckets to the data model: it finds the bucket culled by a
' classification, writes one culling value into a column of many rows, and redraws every viewport
' slot according to the palette's bucket type. Refresh is the main path: for each slot from 0 to
' NumberOfViewports minus 1 it fetches the bucket, maps it to an on-screen viewport, fills it from
' _modelView by classification, by property or as a plain container, then sets titles and labels.
' For property containers the special bucket is filled from GetNoValueCullingRows, which returns
' the filtered-in rows that no bucket in _buckets holds. UpdateLabels repeats only the label step
' of Refresh.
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

' Members of BucketManager.SpecialBucket from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public Class BucketManager

        ''' <summary>
        '''   Tries to get the bucket that is formed based on the given
        '''   classification.
        ''' </summary>
        ''' <param name="classification">
        '''   The <see cref="ClassificationBase"/> instance based on which the
        '''   bucket should be created.
        ''' </param>
        ''' <param name="bucketWithClassification">
        '''   A <see cref="Bucket3D"/> instance that if successfully found for
        '''   the provided classification, it will be filled with the actual
        '''   bucket.
        ''' </param>
        ''' <returns>
        '''   A <see cref="Boolean"/> variable with the value True if the bucket
        '''   was found.
        ''' </returns>
        Public Function TryGetBucketForClassification(classification As ClassificationBase, ByRef bucketWithClassification As Bucket3D) As Boolean
            Dim bucket As Bucket3D

            bucket = Nothing

            ' Slots are scanned in order from 0 to NumberOfViewports minus 1, so when two buckets
            ' share the same classification the lower slot wins; empty slots and buckets without a
            ' culling classification are skipped.
            For i As Integer = 0 To Me.NumberOfViewports - 1
                If Not Me.TryGetBucket(i, bucket) Then
                    Continue For
                End If

                If bucket.CullingClassification Is Nothing Then
                    Continue For
                End If

                ' The match is by reference (Is), not by value, so an equal but distinct
                ' ClassificationBase instance does not match.
                If bucket.CullingClassification Is classification Then
                    bucketWithClassification = bucket
                    Return True
                End If
            Next

            ' When no slot matches, the search climbs to the parent classification and repeats, so
            ' a child is served by the bucket of its nearest ancestor that has one; it ends with
            ' False at the first ancestor that is not a ClassificationIdentity, which includes a
            ' Nothing parent because TypeOf Nothing Is ... yields False. On False,
            ' bucketWithClassification is not assigned here.
            If TypeOf classification Is ClassificationIdentity Then
                Return TryGetBucketForClassification(DirectCast(classification, ClassificationIdentity).Parent, bucketWithClassification)
            Else
                Return False
            End If
        End Function

        ''' <summary>
        '''   Sets the culling keys and values for all rows in the provided row views,
        '''   based on the provided cullng identity and culling value.
        ''' </summary>
        ''' <param name="rows">
        '''   The <see cref="RowViewCollection"/> instance that stores the rows
        '''   which are to be set for the provided culling values.
        ''' </param>
        ''' <param name="cullingIdentity">
        '''   The <see cref="IdentityBase"/> instance that identifies the column
        '''   to which the rows are to be culled.
        ''' </param>
        ''' <param name="cullingValue">
        '''   The culling value as <see cref="String"/> or the serialized culling value.
        ''' </param>
        Public Sub CullRows(rows As RowViewCollection, cullingIdentity As IdentityBase, cullingValue As String)
            Dim column As ColumnBase
            Dim directCullingValue As Object
            Dim verifyNonEmpty As Boolean
            Dim columnType As ColumnType

            ' Typed holders for the parsed culling value; the parse in the first Select runs again
            ' only when a new column is looked up.
            Dim bit As Boolean
            Dim int16t As Int16
            Dim int32t As Int32
            Dim int64t As Int64
            Dim singlet As Single
            Dim doublet As Double

            ' verifyNonEmpty and directCullingValue carry over from row to row and are recomputed
            ' only on a column lookup. They are set per type only for a non-empty cullingValue, so
            ' when cullingValue is empty verifyNonEmpty stays True for every row.
            verifyNonEmpty = True
            directCullingValue = Nothing

            column = Nothing
            columnType = ColumnType.UNUSED

            For Each rowView As RowView In rows
                ' The column is cached and looked up again only when the row's table name or
                ' column name differs from the cached column's, so a run of rows from the same
                ' table costs one lookup and one parse of cullingValue.
                If column Is Nothing OrElse String.Compare(rowView.Table.Name, column.TableName) <> 0 OrElse String.Compare(rowView.ColumnName, column.Name) <> 0 Then
                    column = rowView.Table.Columns(cullingIdentity)

                    ' A table without the culling column logs a warning and the row is skipped;
                    ' column stays Nothing, so the next row triggers a fresh lookup and logs again
                    ' if its table also lacks the column.
                    If column Is Nothing Then
                        DirectCast(rowView.Table.MotherTable.Parent, DataModel.DataModel).TypeMap.LogMessage("CullRows(" & cullingIdentity.Identifier & "," & cullingValue & "): Missing column", DataModel.TypeMapBase.LogSeverity.WARNING)
                        Continue For
                    End If

                    columnType = column.ColumnType

                    'calculate the direct culling value
                    If Not String.IsNullOrEmpty(cullingValue) Then
                        ' For a non-empty value this parse feeds directCullingValue and
                        ' verifyNonEmpty, which are read only in the empty-value branch further
                        ' down; the write branch parses cullingValue again for each row. Bad input
                        ' surfaces here as an exception, for example Int16.Parse("40000") throws
                        ' OverflowException because INT16 holds -32768 to 32767.
                        Select Case columnType
                            Case ColumnType.BIT
                                ' The Single result is narrowed to Boolean, so "0" gives False and
                                ' any other number, such as "2.5", gives True; a non-numeric
                                ' string such as "true" throws FormatException.
                                bit = Single.Parse(cullingValue)
                                directCullingValue = bit

                                verifyNonEmpty = Not bit = False

                            Case ColumnType.INT16
                                int16t = Int16.Parse(cullingValue)
                                directCullingValue = int16t

                                verifyNonEmpty = Not int16t = 0

                            Case ColumnType.INT32
                                int32t = Int32.Parse(cullingValue)
                                directCullingValue = int32t

                                verifyNonEmpty = Not int32t = 0

                            Case ColumnType.INT64
                                int64t = Int64.Parse(cullingValue)
                                directCullingValue = int64t

                                verifyNonEmpty = Not int64t = 0

                            ' The three inch-based column types share one parse and keep the Ticks
                            ' of the parsed InchFractionSixtyFour, with zero ticks treated like
                            ' zero in the integer cases.
                            Case ColumnType.InchFraction64, ColumnType.InchFraction64_2, ColumnType.ImperialLengthNotation
                                directCullingValue = InchFractionSixtyFour.Parse(cullingValue).Ticks

                                verifyNonEmpty = Not (CType(directCullingValue, Long) = 0)

                            ' SNGL and DBLE leave verifyNonEmpty at its earlier value, whereas the
                            ' integer cases set it to False only for zero.
                            Case ColumnType.SNGL
                                singlet = Single.Parse(cullingValue)
                                directCullingValue = singlet


                            Case ColumnType.DBLE
                                doublet = Double.Parse(cullingValue)
                                directCullingValue = doublet


                            ' ASCII keeps the text as it is and switches the non-empty check off.
                            Case ColumnType.ASCII
                                directCullingValue = cullingValue

                                'ASCII has culling value TRUE by default
                                verifyNonEmpty = False

                            Case Else
                                directCullingValue = cullingValue

                        End Select

                    Else
                        'assume empty is stored in datamodel for this column type and also skip the LINK type
                        Select Case columnType
                            ' With an empty cullingValue the stored value is the column type's
                            ' empty form: False for BIT, True for ASCII and Nothing for every
                            ' other type, LINK included.
                            Case ColumnType.BIT
                                directCullingValue = False
                            Case ColumnType.ASCII
                                directCullingValue = True

                            Case Else
                                directCullingValue = Nothing

                        End Select
                    End If

                End If

                'empty only culling values
                If Not String.IsNullOrEmpty(cullingValue) Then

                    ' Non-empty values are written through the column's TableView.ContentChanger,
                    ' parsed to the column's own type; this branch does not read verifyNonEmpty.
                    Select Case columnType
                        Case ColumnType.ASCII
                            column.TableView.ContentChanger.UpdateIdentifiedColumn(rowView.RowIdentity, column.Identity, cullingValue)
                        Case ColumnType.LINK

                            Dim cullingValues() As String

                            ' LINK values hold a path of links separated by semicolons; "A;B;C"
                            ' becomes an array of three Link objects in the same order, and an
                            ' empty part between two semicolons still becomes a Link built from an
                            ' empty string.
                            cullingValues = cullingValue.Split(";")

                            Dim toff(cullingValues.Length - 1) As Link
                            Dim index As Integer = 0

                            For Each value As String In cullingValues
                                toff(index) = New Link(value)
                                index += 1
                            Next

                            column.TableView.ContentChanger.UpdateIdentifiedColumn(rowView.RowIdentity, column.Identity, toff)

                        ' BIT is written here as the parsed Single, not as the Boolean computed
                        ' above.
                        Case ColumnType.BIT
                            column.TableView.ContentChanger.UpdateIdentifiedColumn(rowView.RowIdentity, column.Identity, Single.Parse(cullingValue))

                        Case ColumnType.INT16
                            column.TableView.ContentChanger.UpdateIdentifiedColumn(rowView.RowIdentity, column.Identity, Int16.Parse(cullingValue))

                        Case ColumnType.INT32
                            column.TableView.ContentChanger.UpdateIdentifiedColumn(rowView.RowIdentity, column.Identity, Int32.Parse(cullingValue))

                        Case ColumnType.INT64
                            column.TableView.ContentChanger.UpdateIdentifiedColumn(rowView.RowIdentity, column.Identity, Int64.Parse(cullingValue))

                        Case ColumnType.InchFraction64, ColumnType.InchFraction64_2, ColumnType.ImperialLengthNotation
                            column.TableView.ContentChanger.UpdateIdentifiedColumn(rowView.RowIdentity, column.Identity, InchFractionSixtyFour.Parse(cullingValue))

                        Case ColumnType.SNGL
                            column.TableView.ContentChanger.UpdateIdentifiedColumn(rowView.RowIdentity, column.Identity, Single.Parse(cullingValue))

                        Case ColumnType.DBLE
                            column.TableView.ContentChanger.UpdateIdentifiedColumn(rowView.RowIdentity, column.Identity, Double.Parse(cullingValue))

                        ' Other column types are not written when the value is non-empty.
                        Case Else
                            'ignore it for now

                    End Select

                Else
                    'may be empty valued culling

                    'verifyNonEmpty will prevent long empty sequences of data in the current row, but if the culling field is of LINK type, then the whole link path must be found not only the last object
                    If Not verifyNonEmpty OrElse String.Compare(rowView.Table.GetValue(rowView.RowIdentity, column.Identity), CellDisplay.EmptyLink) <> 0 Then
                        ' An empty value is written only when verifyNonEmpty is False or the
                        ' cell's current value differs from CellDisplay.EmptyLink; because
                        ' verifyNonEmpty stays True for an empty cullingValue, a cell that already
                        ' reads as EmptyLink is left alone. This write goes through
                        ' rowView.Table.ContentChanger, not the column's TableView.
                        rowView.Table.ContentChanger.UpdateIdentifiedColumn(rowView.RowIdentity, column.Identity, directCullingValue)
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Redraws every viewport slot for the given bucket type and sets titles and labels. titles
        ''' is indexed by the on-screen viewport number and labels by the slot number, so both
        ''' dictionaries must hold those keys or the indexer throws KeyNotFoundException. With
        ''' render False no engine refresh happens here.
        ''' </summary>
        Public Sub Refresh(bucketType As palette3DBase.BucketType, showTitles As Boolean, showLabels As Boolean, engine As I3DComponent, titles As Dictionary(Of Integer, UltraFormattedLinkLabel), labels As Dictionary(Of Integer, UltraFormattedLinkLabel), defaultBucketName As String, specialBucketName As String, render As Boolean)
            Dim bucket As Bucket3D = Nothing
            ' viewport starts at -1, which is the value hideAll receives below; inside the loop it
            ' is passed to TryGetViewport for each bucket.
            Dim viewport As Integer = -1
            Dim isVisible As Boolean = False
            Dim rows As New RowViewCollection()

            ' Only property and classification containers hide all actors before the loop.
            If bucketType = palette3DBase.BucketType.PROPERTYCONTAINER OrElse bucketType = palette3DBase.BucketType.CLASSIFICATIONCONTAINER Then
                engine.hideAll(viewport)
            End If

            ' Only classification containers read the filtered-in mother rows; for other types
            ' rows stays an empty collection that is never passed on.
            If bucketType = palette3DBase.BucketType.CLASSIFICATIONCONTAINER Then
                rows = _modelView.FilteredInMotherRows
            End If

            For i As Integer = 0 To NumberOfViewports - 1
                If TryGetBucket(i, bucket) Then
                    ' A bucket counts as visible only if its BucketNumber maps to an on-screen
                    ' viewport, which is then made active before the bucket is filled.
                    If TryGetViewport(bucket.BucketNumber, viewport) Then
                        engine.setActiveViewPort(viewport)
                        isVisible = True
                    Else
                        isVisible = False
                    End If

                    Select Case bucketType
                        Case palette3DBase.BucketType.CONTAINER
                            ' The special-bucket flag goes to one viewport only: viewport 0 when
                            ' DisplayMode is set, otherwise the viewport returned by
                            ' TryGetSpecialBucketViewport; every other viewport, and all of them
                            ' when DisplayOnlySpecialBucket is False or no special viewport is
                            ' found, gets False.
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

                            ' A title is written only for a bucket that maps to a viewport.
                            If showTitles Then
                                If isVisible Then
                                    titles(viewport).Text = bucket.Name
                                End If
                            End If

                        Case palette3DBase.BucketType.CLASSIFICATIONCONTAINER
                            ' Same choice of the single special viewport as for CONTAINER, here
                            ' passing True rather than DisplayOnlySpecialBucket.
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

                            ' The bucket is renamed to its ClassificationName only while titles
                            ' are shown and the bucket is visible, so with showTitles False
                            ' bucket.Name keeps its old value.
                            If bucket.HasClassification() Then
                                If showTitles Then
                                    If isVisible Then
                                        bucket.Name = bucket.ClassificationName
                                        titles(viewport).Text = bucket.Name
                                    End If
                                End If
                            End If

                        Case palette3DBase.BucketType.PROPERTYCONTAINER
                            ' The special bucket is reset, its viewport made active again, and
                            ' refilled with the actors of rows that no bucket holds; every other
                            ' bucket is filled from its culling property.
                            If bucket.IsSpecialBucket Then
                                bucket.Reset()
                                engine.setActiveViewPort(viewport)
                                bucket.AddToBucket(_modelView.GetActorsReferencedByRows(GetNoValueCullingRows()), True)
                            Else
                                bucket.FillBucketsBasedOnProperty(isVisible)
                            End If

                            ' Example: a visible property bucket with culling value "Concrete" is
                            ' renamed "Concrete" and its title shows it; a bucket that is neither
                            ' special nor has a culling identity and value keeps its name and
                            ' title.
                            If showTitles Then
                                If isVisible Then
                                    If bucket.IsSpecialBucket Then
                                        bucket.Name = specialBucketName
                                        titles(viewport).Text = bucket.Name
                                    ElseIf bucket.HasCullingIdentityAndValue() Then
                                        bucket.Name = bucket.CullingValue
                                        titles(viewport).Text = bucket.Name
                                    End If
                                End If
                            End If

                    End Select

                    ' Labels use the slot index i, not the viewport number used for titles.
                    If showLabels Then
                        labels(i).Text = bucket.GetLabelPropertyValueString()
                    End If
                Else
                    ' A slot with no bucket activates viewport i directly, shows an empty actor
                    ' set, clears its label and shows defaultBucketName only when that name is not
                    ' empty.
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

            ' The engine redraw happens once, after all slots are updated, and only when render is
            ' True.
            If render Then
                engine.refresh()
            End If
        End Sub

        ''' <summary>
        ''' Returns the filtered-in mother rows that belong to no bucket in _buckets, skipping rows
        ''' of excluded tables. Example: with buckets holding rows r1 and r2, filtered-in rows r1,
        ''' r2 and r3 give just r3, or nothing if r3's table is excluded. The cost grows with rows
        ''' times buckets, since each row is tested against buckets until one contains it.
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

        ''' <summary>
        ''' Refreshes only the label text of each slot, as the last step of Refresh does, without
        ''' touching buckets or titles; labels must hold keys 0 to _NumberOfViewports minus 1.
        ''' </summary>
        Public Sub UpdateLabels(engine As I3DComponent, labels As Dictionary(Of Integer, UltraFormattedLinkLabel))
            Dim bucket As Bucket3D = Nothing

            For i As Integer = 0 To _NumberOfViewports - 1
                If TryGetBucket(i, bucket) Then
                    labels(i).Text = bucket.GetLabelPropertyValueString()
                Else
                    labels(i).Text = String.Empty
                End If
            Next
        End Sub

End Class
End Namespace
