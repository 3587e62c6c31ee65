' Turns a product's IFC geometry into shape records, and computes bounding boxes with a combined
' hash for packed coordinate arrays. CollectMappedItems walks from the product to its shape
' representations and then to their items through the IFC engine. It records plain items by their
' P21 line, and records mapped items together with their transformation operator and map
' placement, whose vectors ReadVector3 reads. The two bounds functions scan point buffers, one in
' four parallel chunks and one sequentially, and keep a result only when IsNearReferenceOrigin
' accepts the box. On success they write a six-value min/max box into bounds and fold point hashes
' into the caller's hash variable.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex

Namespace CubeImport

    Partial Friend Class ClassificationWriter

        ' Collects the mapped items of the product's shape representations
        Private Shared Function CollectMappedItems(ByVal modelHandle As Long, ByVal product As Long, ByRef mappedItem As SimilarMappedItem, ByVal hideErrors As Boolean, ByRef hasRepresentation As Boolean) As Boolean
            Dim representation As Long = 0
            Dim representations As Long = 0
            Dim representationCount As Long = 0
            Dim shapeRepresentation As Long = 0
            Dim items As Long = 0
            Dim itemCount As Long = 0
            Dim item As Long = 0
            Dim target As Long = 0
            Dim mappedRepresentation As Long = 0
            Dim scale1 As Double = 0
            Dim scale2 As Double = 0
            Dim scale3 As Double = 0
            Dim localOrigin As Double() = Nothing
            Dim axis1 As Double() = Nothing
            Dim axis2 As Double() = Nothing
            Dim axis3 As Double() = Nothing
            Dim mapLocation As Double() = Nothing
            Dim mapAxis As Double() = Nothing
            Dim mapRefDirection As Double() = Nothing
            Dim className As String = String.Empty
            Dim classInfo As Long = 0
            Dim identifier As String = String.Empty

            ' hasRepresentation is cleared only when the product lacks the first attribute; a
            ' representation without the aggregate leaves it True but collects nothing, so the
            ' final shape check then returns False.
            hasRepresentation = True
            If IfcEngine.sdaiGetAttrBN(product, StringResources.StringResources.GetString(6278), IfcEngine.sdaiINSTANCE, representation) = 0 Then
                hasRepresentation = False
            ElseIf IfcEngine.sdaiGetAttrBN(representation, StringResources.StringResources.GetString(6310), IfcEngine.sdaiAGGR, representations) <> 0 Then
                representationCount = 0
                representationCount = IfcEngine.sdaiGetMemberCount(representations)

                ' Elements are fetched by zero-based index; a zero handle means the engine
                ' returned no instance, and that slot is skipped.
                For representationIndex As Long = 0 To representationCount - 1
                    shapeRepresentation = 0
                    IfcEngine.engiGetAggrElement(representations, representationIndex, IfcEngine.sdaiINSTANCE, shapeRepresentation)
                    If shapeRepresentation = 0 Then
                        Continue For
                    End If

                    ' Representations whose uppercased identifier equals resource 6396 bypass the
                    ' filter; all others, including those with a missing or empty identifier, must
                    ' pass TryApplyFilter or are skipped.
                    identifier = ReadNamedAttribute(shapeRepresentation, StringResources.StringResources.GetString(6344), hideErrors)
                    If String.IsNullOrEmpty(identifier) OrElse identifier.ToUpper() <> StringResources.StringResources.GetString(6396) Then
                        If Not TryApplyFilter(modelHandle, shapeRepresentation, hideErrors) Then
                            Continue For
                        End If
                    End If

                    If IfcEngine.sdaiGetAttrBN(shapeRepresentation, StringResources.StringResources.GetString(6408), IfcEngine.sdaiAGGR, items) = 0 Then
                        Continue For
                    End If

                    itemCount = 0
                    itemCount = IfcEngine.sdaiGetMemberCount(items)
                    ' mappedItem is replaced with a fresh container for each representation that
                    ' reaches this point, so on return it holds only the shapes of the last such
                    ' representation, not a union of all of them.
                    mappedItem = New SimilarMappedItem(New List(Of Shape))

                    For itemIndex As Long = 0 To itemCount - 1
                        item = 0
                        IfcEngine.engiGetAggrElement(items, itemIndex, IfcEngine.sdaiINSTANCE, item)
                        If item = 0 Then
                            Continue For
                        End If

                        className = String.Empty
                        ' The entity name comes from the engine's class-info pointer as an ANSI
                        ' string; both sides are uppercased below, so this test ignores case.
                        classInfo = IfcEngine.engiGetInstanceClassInfo(item)
                        className = AnsiPointerToString(classInfo)

                        If className.ToUpper() <> StringResources.StringResources.GetString(6422).ToUpper() Then
                            ' Plain shape item
                            Dim shapeItem As Shape = New Shape(IfcEngine.internalGetP21Line(item))
                            mappedItem.AddShape(shapeItem)
                            Continue For
                        End If

                        scale1 = 0
                        scale2 = 0
                        scale3 = 0
                        mapLocation = New Double(2) {}
                        mapAxis = New Double(2) {}
                        mapRefDirection = New Double(2) {}
                        axis1 = New Double(2) {}
                        axis2 = New Double(2) {}
                        axis3 = New Double(2) {}
                        localOrigin = New Double(2) {}

                        ' Transformation operator of the mapped item
                        target = 0
                        ' A mapped item without this instance attribute ends processing of the
                        ' whole product with an error, and shapes already added to mappedItem stay
                        ' in it.
                        If IfcEngine.sdaiGetAttrBN(item, StringResources.StringResources.GetString(6452), IfcEngine.sdaiINSTANCE, target) = 0 Then
                            Belritro.simplebim.Developer.Core.Application.ReportError(StringResources.StringResources.GetString(7150))
                            Return False
                        End If

                        classInfo = IfcEngine.engiGetInstanceClassInfo(target)
                        className = AnsiPointerToString(classInfo)

                        ' String.Compare with ignoreCase False makes this match case-sensitive,
                        ' unlike the item class test above.
                        If String.Compare(className, StringResources.StringResources.GetString(6482), False) = 0 Then
                            ' This branch reads three scale factors and three axes; the scale
                            ' reads ignore their return value, so a scale that is absent stays 0.
                            IfcEngine.sdaiGetAttrBN(target, StringResources.StringResources.GetString(6578), IfcEngine.sdaiREAL, scale1)
                            IfcEngine.sdaiGetAttrBN(target, StringResources.StringResources.GetString(6592), IfcEngine.sdaiREAL, scale2)
                            IfcEngine.sdaiGetAttrBN(target, StringResources.StringResources.GetString(6608), IfcEngine.sdaiREAL, scale3)

                            ' Each point or direction is read only if the attribute resolves;
                            ' otherwise the zero-filled three-element array allocated above is
                            ' kept.
                            Dim localOriginPoint As Long = 0
                            If IfcEngine.sdaiGetAttrBN(target, StringResources.StringResources.GetString(6624), IfcEngine.sdaiINSTANCE, localOriginPoint) <> 0 Then
                                localOrigin = ReadVector3(localOriginPoint, StringResources.StringResources.GetString(6650))
                            End If

                            Dim axis1Direction As Long = 0
                            If IfcEngine.sdaiGetAttrBN(target, StringResources.StringResources.GetString(6676), IfcEngine.sdaiINSTANCE, axis1Direction) <> 0 Then
                                axis1 = ReadVector3(axis1Direction, StringResources.StringResources.GetString(6690))
                            End If

                            Dim axis2Direction As Long = 0
                            If IfcEngine.sdaiGetAttrBN(target, StringResources.StringResources.GetString(6724), IfcEngine.sdaiINSTANCE, axis2Direction) <> 0 Then
                                axis2 = ReadVector3(axis2Direction, StringResources.StringResources.GetString(6738))
                            End If

                            Dim axis3Direction As Long = 0
                            If IfcEngine.sdaiGetAttrBN(target, StringResources.StringResources.GetString(6772), IfcEngine.sdaiINSTANCE, axis3Direction) <> 0 Then
                                axis3 = ReadVector3(axis3Direction, StringResources.StringResources.GetString(6786))
                            End If

                        ElseIf String.Compare(className, StringResources.StringResources.GetString(6820), False) = 0 Then
                            ' The second recognized operator class supplies one scale and two
                            ' axes, so scale2 and scale3 stay 0 and axis3 stays all zeros when
                            ' passed on.
                            IfcEngine.sdaiGetAttrBN(target, StringResources.StringResources.GetString(6896), IfcEngine.sdaiREAL, scale1)

                            Dim localOriginPoint As Long = 0
                            If IfcEngine.sdaiGetAttrBN(target, StringResources.StringResources.GetString(6910), IfcEngine.sdaiINSTANCE, localOriginPoint) <> 0 Then
                                localOrigin = ReadVector3(localOriginPoint, StringResources.StringResources.GetString(6936))
                            End If

                            Dim axis1Direction As Long = 0
                            If IfcEngine.sdaiGetAttrBN(target, StringResources.StringResources.GetString(6962), IfcEngine.sdaiINSTANCE, axis1Direction) <> 0 Then
                                axis1 = ReadVector3(axis1Direction, StringResources.StringResources.GetString(6976))
                            End If

                            Dim axis2Direction As Long = 0
                            If IfcEngine.sdaiGetAttrBN(target, StringResources.StringResources.GetString(7010), IfcEngine.sdaiINSTANCE, axis2Direction) <> 0 Then
                                axis2 = ReadVector3(axis2Direction, StringResources.StringResources.GetString(7024))
                            End If

                        Else
                            ' Any other operator class stops processing of the product with a
                            ' warning and False, discarding the remaining items and
                            ' representations.
                            Belritro.simplebim.Developer.Core.Application.ReportWarning(StringResources.StringResources.GetString(7058))
                            Return False
                        End If

                        ' Representation map of the mapped item
                        Dim mapSource As Long = 0
                        ' The representation map is read only when present; once it is, its mapped
                        ' representation is required, while the placement and each of its three
                        ' vectors are optional and default to zeros.
                        If IfcEngine.sdaiGetAttrBN(item, StringResources.StringResources.GetString(7242), IfcEngine.sdaiINSTANCE, mapSource) <> 0 Then
                            mappedRepresentation = 0
                            If IfcEngine.sdaiGetAttrBN(mapSource, StringResources.StringResources.GetString(7272), IfcEngine.sdaiINSTANCE, mappedRepresentation) = 0 Then
                                Belritro.simplebim.Developer.Core.Application.ReportWarning(StringResources.StringResources.GetString(7316))
                                Return False
                            End If

                            Dim mapPlacement As Long = 0
                            If IfcEngine.sdaiGetAttrBN(mapSource, StringResources.StringResources.GetString(7422), IfcEngine.sdaiINSTANCE, mapPlacement) <> 0 Then
                                Dim mapLocationPoint As Long = 0
                                If IfcEngine.sdaiGetAttrBN(mapPlacement, StringResources.StringResources.GetString(7452), IfcEngine.sdaiINSTANCE, mapLocationPoint) <> 0 Then
                                    mapLocation = ReadVector3(mapLocationPoint, StringResources.StringResources.GetString(7472))
                                End If

                                Dim mapAxisDirection As Long = 0
                                If IfcEngine.sdaiGetAttrBN(mapPlacement, StringResources.StringResources.GetString(7498), IfcEngine.sdaiINSTANCE, mapAxisDirection) <> 0 Then
                                    mapAxis = ReadVector3(mapAxisDirection, StringResources.StringResources.GetString(7510))
                                End If

                                Dim mapRefDirectionDirection As Long = 0
                                If IfcEngine.sdaiGetAttrBN(mapPlacement, StringResources.StringResources.GetString(7544), IfcEngine.sdaiINSTANCE, mapRefDirectionDirection) <> 0 Then
                                    mapRefDirection = ReadVector3(mapRefDirectionDirection, StringResources.StringResources.GetString(7572))
                                End If
                            End If
                        End If

                        ' ShapeMappedItem receives the mapped representation's P21 line, then
                        ' scale1 to scale3, then the three placement vectors, then the operator's
                        ' origin and three axes, in that order.
                        Dim shapeMapped As ShapeMappedItem = New ShapeMappedItem(IfcEngine.internalGetP21Line(mappedRepresentation), scale1, scale2, scale3, mapLocation, mapAxis, mapRefDirection, localOrigin, axis1, axis2, axis3)
                        mappedItem.AddShape(shapeMapped)
                    Next
                Next
            End If

            ' False here covers a product without representation, every representation filtered
            ' out or lacking items, and item aggregates that held only null handles.
            If mappedItem Is Nothing OrElse Not mappedItem.HasShapes() Then
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' found reports whether the instance resolves the attribute; the return value is False in
        ''' both cases and mappedItem is not touched, so found is the only informative output.
        ''' </summary>
        Private Shared Function ProbeMappingSource(ByVal instance As Long, ByRef mappedItem As SimilarMappedItem, ByVal hideErrors As Boolean, ByRef found As Boolean) As Boolean
            Dim source As Long = 0
            If IfcEngine.sdaiGetAttrBN(instance, StringResources.StringResources.GetString(7606), IfcEngine.sdaiINSTANCE, source) = 0 Then
                found = False
                Return False
            End If

            found = True
            Return False
        End Function

        ' Returns an array of 3 doubles read from a real aggregate
        Private Shared Function ReadVector3(ByVal instance As Long, ByVal attributeName As String) As Double()
            ' result is allocated before the lookup, so a missing attribute yields (0, 0, 0)
            ' rather than Nothing.
            Dim result As Double() = New Double(2) {}
            Dim aggregate As Long = 0
            If IfcEngine.sdaiGetAttrBN(instance, attributeName, IfcEngine.sdaiAGGR, aggregate) = 0 Then
                Return result
            End If

            Dim count As Long = 0
            count = IfcEngine.sdaiGetMemberCount(aggregate)
            Dim index As Integer = 0
            ' Members are copied in order up to the aggregate count; a two-member aggregate such
            ' as (3.5, -1.0) yields (3.5, -1.0, 0) because the third slot keeps its zero.
            While index < count
                Dim value As Double = 0
                IfcEngine.engiGetAggrElement(aggregate, index, IfcEngine.sdaiREAL, value)
                result(index) = value
                index += 1
            End While

            Return result
        End Function

        ''' <summary>
        ''' Min and max start from the bounds of the first chunk, so the merged box holds only the
        ''' chunk bounds. hash is not reset
        ''' here; chunk hashes are XORed into the value the caller passes in. bounds must already
        ''' hold at least six elements.
        ''' </summary>
        Private Shared Function ComputeFloatBounds(ByVal db As Model, ByVal points As Single(), ByVal pointCount As Long, ByRef bounds As Single(), ByRef hash As Long, ByVal isTriplets As Boolean) As Boolean
            Dim minX As Double = 0
            Dim minY As Double = 0
            Dim minZ As Double = 0
            Dim maxX As Double = 0
            Dim maxY As Double = 0
            Dim maxZ As Double = 0
            Dim valueCount As Long = 0
            Dim chunkSize As Integer = 0
            Dim chunkCount As Integer = 0
            Dim tasks As Task(Of ChunkResult)()
            Dim range As ChunkRange
            Dim result As ChunkResult

            ' BoundsTask holds the shared point array and layout flag; every task calls its
            ' Compute with a different ChunkRange, so the array is only read concurrently here.
            Dim boundsTask As BoundsTask = New BoundsTask()
            boundsTask.IsTriplets = isTriplets
            boundsTask.Points = points

            valueCount = 0
            ' With triplets each point occupies six array entries and otherwise three, so
            ' valueCount counts entries to scan, not points.
            If boundsTask.IsTriplets Then
                valueCount = pointCount * 6
            Else
                valueCount = pointCount * 3
            End If

            chunkSize = 0
            chunkCount = 4
            ' VB's / yields a Double and CInt rounds it to the nearest integer, ties to even; for
            ' example 4 points without triplets give valueCount 12 and chunkSize 3, so the ranges
            ' are 0-3, 3-6, 6-9 and 9-12.
            chunkSize = CInt(valueCount / chunkCount)

            tasks = New Task(Of ChunkResult)(chunkCount - 1) {}
            For chunkIndex As Integer = 0 To tasks.Length - 1
                ' The last chunk always ends at valueCount, so any rounding of chunkSize cannot
                ' drop trailing entries.
                If chunkIndex <> tasks.Length - 1 Then
                    range = New ChunkRange(chunkIndex * chunkSize, (chunkIndex + 1) * chunkSize, boundsTask.IsTriplets)
                Else
                    range = New ChunkRange(chunkIndex * chunkSize, CInt(valueCount), boundsTask.IsTriplets)
                End If
                ' range travels as the task's state object, so each task works on the ChunkRange
                ' created in its own iteration even though the variable is reassigned.
                tasks(chunkIndex) = Task.Factory.StartNew(Of ChunkResult)(New Func(Of Object, ChunkResult)(AddressOf boundsTask.Compute), range)
            Next

            ' WaitAll blocks until every chunk finishes; a faulted task makes it throw, so no
            ' partial merge takes place.
            Task.WaitAll(tasks)

            For resultIndex As Integer = 0 To tasks.Length - 1
                result = tasks(resultIndex).Result

                ' Merging compares in Double although chunk bounds come from single-precision
                ' data; index 0 seeds all six values from the first chunk.
                If resultIndex = 0 OrElse minX > result.Bounds.XMin Then
                    minX = result.Bounds.XMin
                End If
                If resultIndex = 0 OrElse minY > result.Bounds.YMin Then
                    minY = result.Bounds.YMin
                End If
                If resultIndex = 0 OrElse minZ > result.Bounds.ZMin Then
                    minZ = result.Bounds.ZMin
                End If
                If resultIndex = 0 OrElse maxX < result.Bounds.XMax Then
                    maxX = result.Bounds.XMax
                End If
                If resultIndex = 0 OrElse maxY < result.Bounds.YMax Then
                    maxY = result.Bounds.YMax
                End If
                If resultIndex = 0 OrElse maxZ < result.Bounds.ZMax Then
                    maxZ = result.Bounds.ZMax
                End If

                ' XOR is order independent, so the merged hash does not depend on chunk completion
                ' order, and the caller's incoming value is kept in the mix.
                hash = hash Xor result.Hash
            Next

            ' The box is narrowed to Single for the origin check; when it fails, bounds is left
            ' unchanged and False returned, though hash has already been updated.
            If Not IsNearReferenceOrigin(db, CSng(minX), CSng(maxX), CSng(minY), CSng(maxY), CSng(minZ), CSng(maxZ)) Then
                Return False
            End If

            bounds(0) = CSng(minX)
            bounds(1) = CSng(minY)
            bounds(2) = CSng(minZ)
            bounds(3) = CSng(maxX)
            bounds(4) = CSng(maxY)
            bounds(5) = CSng(maxZ)
            Return True
        End Function

        ''' <summary>
        ''' Like the single-precision version, min and max start from the first point. With zero
        ''' points, the bounds stay zero and hash is left unchanged.
        ''' </summary>
        Friend Shared Function ComputeDoubleBounds(ByVal db As Model, ByRef points As Double(), ByVal pointCount As Long, ByRef bounds As Double(), ByRef hash As Long, ByVal isTriplets As Boolean) As Boolean
            Dim minX As Double = 0
            Dim minY As Double = 0
            Dim minZ As Double = 0
            Dim maxX As Double = 0
            Dim maxY As Double = 0
            Dim maxZ As Double = 0
            Dim pointX As Double = 0
            Dim pointY As Double = 0
            Dim pointZ As Double = 0
            Dim index As Integer = 0
            Dim valueCount As Long = 0

            ' Same layout rule as the single-precision version: six entries per point with
            ' triplets, three otherwise.
            If isTriplets Then
                valueCount = pointCount * 6
            Else
                valueCount = pointCount * 3
            End If

            ' Only the first three entries of each group are coordinates; with triplets the stride
            ' of six skips the other three.
            While index < valueCount
                ' Rounding to RoundingDigits before comparing and hashing makes coordinates that
                ' differ only beyond that precision produce the same bounds and hash.
                pointX = Math.Round(points(index), RoundingDigits)
                pointY = Math.Round(points(index + 1), RoundingDigits)
                pointZ = Math.Round(points(index + 2), RoundingDigits)

                If index = 0 Then
                    minX = pointX
                    minY = pointY
                    minZ = pointZ
                    maxX = pointX
                    maxY = pointY
                    maxZ = pointZ
                    ' The first point overwrites the caller's hash instead of combining with it,
                    ' unlike the chunked single-precision version.
                    hash = pointX.GetHashCode() Xor pointY.GetHashCode() Xor pointZ.GetHashCode()
                Else
                    If minX > pointX Then
                        minX = pointX
                    End If
                    If minY > pointY Then
                        minY = pointY
                    End If
                    If minZ > pointZ Then
                        minZ = pointZ
                    End If
                    If maxX < pointX Then
                        maxX = pointX
                    End If
                    If maxY < pointY Then
                        maxY = pointY
                    End If
                    If maxZ < pointZ Then
                        maxZ = pointZ
                    End If
                    ' Adding before the XOR makes the hash depend on point order, so the same
                    ' points listed in another order usually give a different value.
                    hash = (hash + pointX.GetHashCode()) Xor pointY.GetHashCode() Xor pointZ.GetHashCode()
                End If

                If isTriplets Then
                    index += 6
                Else
                    index += 3
                End If
            End While

            ' With zero points the loop never runs and an all-zero box still goes through the
            ' origin check.
            If Not IsNearReferenceOrigin(db, minX, maxX, minY, maxY, minZ, maxZ) Then
                Return False
            End If

            ' bounds must already hold at least six elements; it is written only after the origin
            ' check passes, as min X, Y, Z followed by max X, Y, Z.
            bounds(0) = minX
            bounds(1) = minY
            bounds(2) = minZ
            bounds(3) = maxX
            bounds(4) = maxY
            bounds(5) = maxZ
            Return True
        End Function

    End Class

End Namespace
