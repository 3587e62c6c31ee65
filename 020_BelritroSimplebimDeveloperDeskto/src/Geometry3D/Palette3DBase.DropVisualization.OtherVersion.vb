' Handles a drop onto the bucket palette. It turns the dragged payload into a RowViewCollection,
' finds the bucket index the drop landed on, creates a bucket there when there is none, and then
' adds the rows in the way the current _bucketType requires. The field _dragSourceID links the
' drop to the drag start: it holds the index of the bucket the drag left, and a negative value
' means there is no source bucket. Every exit path, early or normal, sets it back to -1 so the
' next drag starts fresh. Only a non-empty row set gets past the checks. For the property and
' classification types, the label families that are switched on are refreshed at the end.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Desktop.Ribbon
Imports Infragistics.Win.FormattedLinkLabel

' Members of Palette3DBase.DropVisualization from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase

    Private Sub palette3DBase_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        Dim ksvc As ActorKeyValueCollection = Nothing
        Dim dr As DragDropWrapper = Nothing
        Dim datamodelviews As RowViewCollection = Nothing
        Dim i As Integer = 0
        Dim b3D As Bucket3D = Nothing
        Dim isContainer As Boolean = False
        Dim myBucket3Di As Bucket3D = Nothing
        Dim _bucketTypeTemp As BucketType
        Dim lid As ClassificationBase = Nothing
        Dim NewObjecTextTemp As String = Nothing
        Dim prop As IdentityBase = Nothing
        Dim NewText As String = Nothing, value1 As String = Nothing
        Dim _bucketTypeTemp2 As BucketType
        Dim uniqueImage As Bucket3D = Nothing, _classification As Bucket3D = Nothing, _property As Bucket3D = Nothing

        ' When the landing zone is shown and this check on the manager holds, the drop is ignored
        ' entirely. Only the drag source is cleared.
        If GntZV7lRZe6Ot6hLIor(_viewportBucketManager) AndAlso _showLandingZone Then
            _dragSourceID = -1
            Return
        End If

        datamodelviews = Nothing
        b3D = Nothing
        isContainer = False
        HeOxTF4IgM9t8yLCyxk(Engine3D, False)
        dr = DirectCast(p33b964lKYsgqFfiMPM(DlkXEd4xm6ItWGpwls0(e)), DragDropWrapper)

        ' There are two ways to get rows. If the wrapper's text matches the resource text from
        ' GetText, the rows come straight from the wrapper, either added into a fresh collection
        ' or cast from a ready RowViewCollection. Otherwise actor keys are read from the drop and
        ' resolved into row views.
        If ljpjkU40HhpUrkGIX3L(bm0s9Q4UEqA9qlZu9Ch(dr), GetText(23508)) Then
            If yYmY2V4aFmD7fGnnwh3(dr) Then
                datamodelviews = New RowViewCollection()
                mN1QdT4cmtrbQinCoYP(datamodelviews, dMhu6p4YbsdsoAmGgn6(dr))
            ElseIf aVoQVS4ned7sCl5udSe(dr) Then
                datamodelviews = DirectCast(S81nGP4Pu4xjNYc56CJ(dr), RowViewCollection)
            End If
        Else
            ksvc = getActorKeysFromDragDrop(dr)
            ' When the drag started on a bucket that still exists, that bucket is combined with
            ' the key collection before the keys are resolved. The resolved rows then reflect the
            ' source bucket as well.
            If _dragSourceID >= 0 Then
                myBucket3Di = Nothing
                If _viewportBucketManager.TryGetBucket(_dragSourceID, myBucket3Di) Then
                    EvadD54R61Ok9m6crTg(ksvc, LNp9eq4LZZ8CxRyPyML(myBucket3Di))
                End If
            End If
            datamodelviews = DirectCast(nsUlcb4Sba765CYuqBU(ChF7Okwb3GA0Nhg57FK(Me), ksvc), RowViewCollection)
        End If

        ' A missing or empty row set ends the drop before any bucket is created or changed.
        If datamodelviews Is Nothing OrElse LPErhDJZD6CsPnUGMax(datamodelviews) <= 0 Then
            _dragSourceID = -1
            Return
        End If

        ' i is the target bucket index computed from two values of the drop event. It is compared
        ' with _dragSourceID and also indexes _titleLabels and _subTitleLabels, so it must be a
        ' valid index wherever those arrays are used.
        i = yBs7ERtaqb(roaeWR4ExA9fB8bQgxl(e), wveypf4r454ts8tghBX(e))

        'dropped back on the bucket it was dragged from
        If i = _dragSourceID Then
            ' A drop back onto its own source bucket adds no rows. Only the viewport call and the
            ' bucket call run.
            If _viewportBucketManager.TryGetBucket(i, b3D) Then
                asfmePxXY7qBwErmPZ1(GetEngine3D(Me), i)
                hEanZYxw66CaSmpTpyO(b3D)
            End If
            _dragSourceID = -1
            Return
        End If

        ' When no bucket exists at i and status bar buttons are hidden, the drop is refused.
        ' Otherwise a bucket is created: a plain one when classifications are not created on the
        ' fly, or a classification or property bucket depending on _bucketType.
        If Not _viewportBucketManager.TryGetBucket(i, b3D) Then
            If Not _showStatusBarButtons Then
                _dragSourceID = -1
                Return
            End If

            If Not _createClassificationsOntheFly Then
                b3D = DIB7XLmU0u(LhNSbx4sdLwwXpTlTmX(_viewportBucketManager, i), True)
                PklBQX4o4aEjfyd3BSD(_viewportBucketManager, i, b3D)
            Else
                _bucketTypeTemp = _bucketType
                If _bucketTypeTemp = BucketType.CLASSIFICATIONCONTAINER Then
                    lid = Nothing
                    NewObjecTextTemp = String.Empty
                    NewObjecTextTemp = DirectCast(gZ49iE4ZDR6mKTnB4FD(Om4Tru4uQF5Q9iu8bxD(), v84T5x4eRYNrmCG3ph2(), UcOjwq4vdRW40Hdjrv2(dr), -1, -1), String)
                    ' An empty result from the text call, or a failed lookup of lid, cancels the
                    ' drop before DIB7XLmU0u runs. No empty bucket is left behind at i.
                    If PDBexUNVukOgmAjEUnq(NewObjecTextTemp, String.Empty, False) = 0 Then
                        _dragSourceID = -1
                        Return
                    End If
                    If Not sGjFKOONoN(NewObjecTextTemp, lid) Then
                        _dragSourceID = -1
                        Return
                    End If
                    b3D = DIB7XLmU0u(LhNSbx4sdLwwXpTlTmX(_viewportBucketManager, i), True)
                    jvI5luJ0cgo5NAHsqcT(b3D, lid)
                    PklBQX4o4aEjfyd3BSD(_viewportBucketManager, i, b3D)
                    If _showTitles Then
                        xBb31rl0ZhtX4bsU9oE(_titleLabels(i), XhuPle4gh0p3puShfr8(b3D))
                        QrKYvRJay8AhRd3h80P(b3D, XhuPle4gh0p3puShfr8(b3D))
                    End If
                ElseIf _bucketTypeTemp = BucketType.PROPERTYCONTAINER Then
                    prop = Nothing
                    NewText = String.Empty
                    ' A property bucket needs the parent culling property identity. The starting
                    ' value is empty when _propertyEditingNoDefaultValue is set and the wrapper's
                    ' text otherwise. A False result from krK3bVtJjk cancels the drop.
                    If Not _viewportBucketManager.TryGetParentCullingPropertyIdentity(prop) Then
                        _dragSourceID = -1
                        Return
                    End If
                    If _propertyEditingNoDefaultValue Then
                        value1 = String.Empty
                    Else
                        value1 = DirectCast(UcOjwq4vdRW40Hdjrv2(dr), String)
                    End If
                    If Not krK3bVtJjk(DirectCast(wdGV134MHmE40Rs6aEt(), String), DirectCast(cfmNLgxRr1e7ue8pYLc(H4ReY44TTyiqufKoFTR(), orTLi54D5DfgW0SFZ91(prop)), String), DirectCast(orTLi54D5DfgW0SFZ91(prop), String), value1, True, NewText) Then
                        _dragSourceID = -1
                        Return
                    End If
                    b3D = DIB7XLmU0u(LhNSbx4sdLwwXpTlTmX(_viewportBucketManager, i), True)
                    QryveTJI5liM7e0uUIL(b3D, prop)
                    HgE3ZwJY1qtaL2imrlM(b3D, NewText)
                    PklBQX4o4aEjfyd3BSD(_viewportBucketManager, i, b3D)
                    If _showTitles Then
                        ' The special bucket title takes precedence over the entered value for the
                        ' title label and the bucket title.
                        If QPnPJG4i9HMjN3bRS3w(b3D) Then
                            xBb31rl0ZhtX4bsU9oE(_titleLabels(i), _specialBucketTitle)
                            QrKYvRJay8AhRd3h80P(b3D, _specialBucketTitle)
                        Else
                            xBb31rl0ZhtX4bsU9oE(_titleLabels(i), NewText)
                            QrKYvRJay8AhRd3h80P(b3D, NewText)
                        End If
                    End If
                End If
            End If
        End If

        ' In the second phase, the source bucket is looked up again into _property,
        ' _classification or uniqueImage. The TryGetBucket result is ignored, so later IsNot
        ' Nothing checks decide whether a source bucket takes part.
        _bucketTypeTemp2 = _bucketType
        Select Case _bucketTypeTemp2
            Case BucketType.PROPERTYCONTAINER
                _property = Nothing
                _viewportBucketManager.TryGetBucket(_dragSourceID, _property)
                ' The two property branches differ only in the last argument to
                ' BRkwpC5dQkjYjmxn7k9. Where a source bucket exists, the drag is applied to it.
                ' Where there is none, the manager handles the new target instead.
                If VDL8Wj5AUbTPg2AuqFG(b3D) Then
                    If _property IsNot Nothing Then
                        asfmePxXY7qBwErmPZ1(GetEngine3D(Me), _dragSourceID)
                        xSuVcq4QWsnwtJHlBI8(_property, dr)
                    Else
                        Dofl0l4BNM2FDSpjngF(_viewportBucketManager, b3D, dr)
                    End If
                    BRkwpC5dQkjYjmxn7k9(_viewportBucketManager, datamodelviews, MFkpb45KMvHBg0gJjsw(b3D), lKdjNn5XXSStyBZXo4N(b3D))
                    asfmePxXY7qBwErmPZ1(GetEngine3D(Me), i)
                    aphlwC43uYjVGyN5SYO(b3D, dr, False)
                    ' XIC7YYBIQe and pJCWIj5j9DKSGWgfgCO run on the target only when
                    ' T49Yhj4W4lDHXfJPNdV(b3D) is False.
                    If Not T49Yhj4W4lDHXfJPNdV(b3D) Then
                        XIC7YYBIQe(i)
                        pJCWIj5j9DKSGWgfgCO(GetEngine3D(Me), i)
                    End If
                ElseIf QPnPJG4i9HMjN3bRS3w(b3D) Then
                    If _property IsNot Nothing Then
                        asfmePxXY7qBwErmPZ1(GetEngine3D(Me), _dragSourceID)
                        xSuVcq4QWsnwtJHlBI8(_property, dr)
                    Else
                        Dofl0l4BNM2FDSpjngF(_viewportBucketManager, b3D, dr)
                    End If
                    BRkwpC5dQkjYjmxn7k9(_viewportBucketManager, datamodelviews, MFkpb45KMvHBg0gJjsw(b3D), String.Empty)
                    asfmePxXY7qBwErmPZ1(GetEngine3D(Me), i)
                    aphlwC43uYjVGyN5SYO(b3D, dr, False)
                    If Not T49Yhj4W4lDHXfJPNdV(b3D) Then
                        XIC7YYBIQe(i)
                        pJCWIj5j9DKSGWgfgCO(GetEngine3D(Me), i)
                    End If
                End If

            Case BucketType.CLASSIFICATIONCONTAINER
                _classification = Nothing
                _viewportBucketManager.TryGetBucket(_dragSourceID, _classification)
                ' The calls on ChF7Okwb3GA0Nhg57FK(Me) with True and then False bracket the
                ' classification work. isContainer is False only when _specialNumberOneBucket is
                ' set and the source bucket passes QPnPJG4i9HMjN3bRS3w.
                If nmGrsm4yl7TIKt9hr9K(b3D) Then
                    swsxUm49G64Xx4P6Chh(ChF7Okwb3GA0Nhg57FK(Me), True)
                    ewnXfo4HqFaCAlBJ47V(aWV9Xt42Bon2Q7A5Vl3())
                    If Not Myruf84b6wVlwDNfaKI(RTeSoI4FLwM7i1XeBpU(imUi004preopech5uQw())) Then
                        If _specialNumberOneBucket AndAlso QPnPJG4i9HMjN3bRS3w(_classification) Then
                            isContainer = False
                        Else
                            isContainer = True
                        End If
                        eZdmJ84zGrv1hBC36Mv(_viewportBucketManager, datamodelviews, FQ0jBu4hJ9Wn3FrCFGT(b3D), _uniqueBuckets, _classification, isContainer)
                    End If
                    HF9TMf5kekSS7v8HLDb(_viewportBucketManager, datamodelviews, FQ0jBu4hJ9Wn3FrCFGT(b3D))
                    pZQ99m5qKFQwMLptcgA(aWV9Xt42Bon2Q7A5Vl3())
                    b1Y14i56w62M4Ebbla8(ChF7Okwb3GA0Nhg57FK(Me), False)
                    If Not T49Yhj4W4lDHXfJPNdV(b3D) Then
                        XIC7YYBIQe(i)
                    End If
                End If

            ' The plain container branch refreshes its own labels and calls the manager's Refresh,
            ' then returns. It therefore skips the shared label updates after the Select.
            Case BucketType.CONTAINER
                uniqueImage = Nothing
                _viewportBucketManager.TryGetBucket(_dragSourceID, uniqueImage)
                asfmePxXY7qBwErmPZ1(GetEngine3D(Me), i)
                aphlwC43uYjVGyN5SYO(b3D, dr, True)
                ' With a source bucket, the drag is applied to that bucket. Without one, the
                ' manager handles the target, but only when _uniqueBuckets is set.
                If _dragSourceID >= 0 Then
                    If Not Myruf84b6wVlwDNfaKI(RTeSoI4FLwM7i1XeBpU(imUi004preopech5uQw())) Then
                        xSuVcq4QWsnwtJHlBI8(uniqueImage, dr)
                    End If
                ElseIf _uniqueBuckets Then
                    Dofl0l4BNM2FDSpjngF(_viewportBucketManager, b3D, dr)
                End If

                If _showTitles Then
                    UpdateTitleLabels()
                End If
                If _showDragAndDropTitles Then
                    UpdateDragAndDropTitles()
                End If
                If _showLabels Then
                    UpdateSubTitleLabels()
                    xBb31rl0ZhtX4bsU9oE(_subTitleLabels(i), YmEdTplU38wdX26i6HW(b3D))
                End If
                _viewportBucketManager.Refresh(_bucketType, _showTitles, _showLabels, DirectCast(GetEngine3D(Me), I3DComponent), _titleLabels, _subTitleLabels, _defaultBucketName, _specialBucketTitle, False)
                If Not T49Yhj4W4lDHXfJPNdV(b3D) Then
                    XIC7YYBIQe(i)
                End If
                Sl8Yot4VcQpmklpleES(GetEngine3D(Me))
                _dragSourceID = -1
                Return

            ' Any other bucket type ignores the drop.
            Case Else
                _dragSourceID = -1
                Return
        End Select

        ' This tail runs only after the property and classification branches, because the other
        ' cases have already returned.
        If _showTitles Then
            UpdateTitleLabels()
        End If
        If _showDragAndDropTitles Then
            UpdateDragAndDropTitles()
        End If
        If _showLabels Then
            UpdateSubTitleLabels()
        End If
        _dragSourceID = -1
    End Sub

End Class
End Namespace
