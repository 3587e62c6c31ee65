' Consolidates reference geometry in a model by merging the actors of related rows' reference
' geometry into other rows, as a template module run through Apply. Both Apply overloads run the
' same five passes in a fixed order over one Model. Each pass finds a table by entity identity key
' and follows reference value lists to rows through o.Helper.GetTableRow. It then calls
' MergeActors on a target row, mostly only when the source has reference geometry with at least
' one actor. Later passes read geometry that earlier passes may already have grown, so the order
' decides how far merged actors spread.
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.DataCube.Layers
Imports Belritro.simplebim.Developer.Core.Libraries.IFC2x3

Public Class AddReferenceGeometryForContainersTemplate

    Implements ITemplateModule

    Private _semanticClassifications As SemanticClassification


    ' --- REFERENCE GEOMETRY --- 
    Public Sub Apply(modelView As DataModelView.ModelView) Implements ITemplateModule.Apply
        ' Order matters: the recursive pass runs before the filling-element and all-container
        ' passes, so those two merge from rows whose geometry may already include their children's
        ' actors. Reordering changes the result.
        Call Me.AddContainerInformation(modelView.Model)
        Call Me.AddReferenceGeometryForHumanSpatialZone(modelView.Model)
        Call Me.AddReferenceGeometryRecursively(modelView.Model)
        Call Me.AddReferenceGeometryForFillingElements(modelView.Model)
        Call Me.AddReferenceGeometryForAllContainers(modelView.Model)
    End Sub

    ''' <summary>
    ''' Same five passes as the public Apply, for callers in the assembly that hold a Model without
    ''' a view; keep both sequences in step when changing either.
    ''' </summary>
    Friend Sub Apply(ByVal o As Model)

        Call Me.AddContainerInformation(o)
        Call Me.AddReferenceGeometryForHumanSpatialZone(o)
        Call Me.AddReferenceGeometryRecursively(o)
        Call Me.AddReferenceGeometryForFillingElements(o)
        Call Me.AddReferenceGeometryForAllContainers(o)

    End Sub

#Region "Reference Geometry"

    ' Das Merge der Bounding Box ist heute bereits Standard und wird meißtens direkt bei Cubifier durchgeführt.

    ''' <summary>
    ''' Die reference geometry der Räume, soweit vorhanden, wird der Reference geometry der in den Räumen liegenden Container hinzugefügt
    ''' </summary>
    Private Sub AddReferenceGeometryForHumanSpatialZone(ByRef o As Model)

        ' For each row of the table with identity 5.1, follows its 5.2 list to related rows. For
        ' those whose table has identity 5.2, it follows their 6.3 list and merges each
        ' actor-bearing geometry into the outer row.
        Dim bounds As ReferenceValueList = Nothing

        Dim spaceTable As Table = Nothing


        ' When the model has no such table the pass does nothing; the guard keeps the indexer
        ' below from being used with a key the collection lacks.
        If o.Tables.Contains(Identities.GetEntityIdentityKey(5.1)) Then

            spaceTable = o.Tables(Identities.GetEntityIdentityKey(5.1))

            bounds = Nothing

            For Each row In spaceTable.Rows

                ' Rows without a 5.2 reference list are skipped entirely.
                If row.Helper.TryGetReferenceValueList(5.2, bounds) Then

                    For Each space As ReferenceValue In bounds

                        Dim spaceRow As Row = o.Helper.GetTableRow(space)

                        ' The test is on the identities of the referenced row's table, looked up
                        ' through space.TableKey, not on the row itself.
                        If o.Tables(space.TableKey).Identities.Contains(Identities.GetEntityIdentityKey(5.2)) Then

                            Dim boundedByIds As ReferenceValueList = Nothing

                            If spaceRow.Helper.TryGetReferenceValueList(6.3, boundedByIds) Then

                                ' 1 Loop

                                For Each id As ReferenceValue In boundedByIds

                                    Dim boundedByRow As Row = o.Helper.GetTableRow(id)

                                    ' Rows without reference geometry or with zero actors
                                    ' contribute nothing, so MergeActors only ever receives
                                    ' non-empty geometry here.
                                    If boundedByRow.HasReferenceGeometry Then

                                        If boundedByRow.ReferenceGeometry.ActorCount > 0 Then

                                            ' The target is the outer row from spaceTable, not
                                            ' spaceRow. A row referencing two related rows with
                                            ' three bounded rows each can receive up to six
                                            ' merges.
                                            row.ReferenceGeometry.MergeActors(boundedByRow.ReferenceGeometry)

                                        End If
                                    End If

                                Next

                            End If

                        End If
                    Next
                End If
            Next
        End If

    End Sub


    ''' <summary>
    ''' Same shape as the pass above: each row of the table with identity 2.1 follows 7.3 to rows
    ''' whose table has identity 4.4. It then follows their 6.6 list and merges actor-bearing
    ''' geometry into the element row.
    ''' </summary>
    Private Sub AddReferenceGeometryForFillingElements(ByRef o As Model)

        Dim containedIn As ReferenceValueList = Nothing

        Dim buildingElementTable As Table = Nothing

        If o.Tables.Contains(Identities.GetEntityIdentityKey(2.1)) Then

            buildingElementTable = o.Tables(Identities.GetEntityIdentityKey(2.1))

            containedIn = Nothing

            For Each row In buildingElementTable.Rows

                If row.Helper.TryGetReferenceValueList(7.3, containedIn) Then

                    For Each id As ReferenceValue In containedIn

                        Dim container = o.Helper.GetTableRow(id)

                        If o.Tables(id.TableKey).Identities.Contains(Identities.GetEntityIdentityKey(4.4)) Then

                            Dim boundedByIds As ReferenceValueList = Nothing

                            If container.Helper.TryGetReferenceValueList(6.6, boundedByIds) Then

                                For Each boundedById As ReferenceValue In boundedByIds

                                    Dim boundedByRow As Row = o.Helper.GetTableRow(boundedById)

                                    ' Continue For skips rows without reference geometry before
                                    ' ActorCount is read on them.
                                    If Not boundedByRow.HasReferenceGeometry Then Continue For

                                    If boundedByRow.ReferenceGeometry.ActorCount > 0 Then

                                        row.ReferenceGeometry.MergeActors(boundedByRow.ReferenceGeometry)

                                    End If

                                Next

                            End If

                        End If
                    Next
                End If
            Next

        End If

    End Sub


    ''' <summary>
    ''' Adds three string columns to the matched table, then for each row follows its single
    ''' reference to another row. When that row's table passes the identity check, it copies up to
    ''' three string values into the new columns and merges the geometry of every row in the
    ''' reference list.
    ''' </summary>
    Private Sub AddContainerInformation(ByRef o As Model)

        Dim containerTable As Table = Nothing

        Dim references As ReferenceValueList = Nothing

        Dim containerReference As ReferenceValue = Nothing

        Dim firstValue As StringValue = Nothing
        Dim secondValue As StringValue = Nothing
        Dim thirdValue As StringValue = Nothing

        If o.Tables.Contains(Identities.GetEntityIdentityKey("")) Then

            containerTable = o.Tables(Identities.GetEntityIdentityKey(""))

            ' The columns are created once, before the loop, so every row can add cells by column
            ' key. A value missing on the referenced row simply leaves that cell absent for the
            ' row.
            Dim firstColumn As ColumnBase = containerTable.Columns.Add(Belritro.simplebim.Developer.Core.Libraries.DC.Identities.GetIdentity("", o), ColumnType.String)
            Dim secondColumn As ColumnBase = containerTable.Columns.Add(Belritro.simplebim.Developer.Core.Libraries.DC.Identities.GetIdentity("", o), ColumnType.String)
            Dim thirdColumn As ColumnBase = containerTable.Columns.Add(Belritro.simplebim.Developer.Core.Libraries.DC.Identities.GetIdentity("", o), ColumnType.String)

            For Each row In containerTable.Rows

                ' Rows without the reference are left untouched, including their new cells.
                If row.Helper.TryGetReferenceValue("", containerReference) Then

                    Dim referencedRow As Row

                    referencedRow = o.Helper.GetTableRow(containerReference)

                    ' Checks the referenced row's own Table identities, where the other passes
                    ' index o.Tables by TableKey.
                    If referencedRow.Table.Identities.Contains(Identities.GetEntityIdentityKey("")) Then

                        If referencedRow.Helper.TryGetStringValue("", firstValue) Then
                            row.Cells.Add(firstColumn.Key, firstValue)
                        End If

                        If referencedRow.Helper.TryGetStringValue("", secondValue) Then
                            row.Cells.Add(secondColumn.Key, secondValue)
                        End If

                        If referencedRow.Helper.TryGetStringValue("", thirdValue) Then
                            row.Cells.Add(thirdColumn.Key, thirdValue)
                        End If

                        ' The reference list is read only for rows whose referenced row passed the
                        ' identity check above.
                        If row.Helper.TryGetReferenceValueList("", references) Then

                            For Each id As ReferenceValue In references

                                referencedRow = o.Helper.GetTableRow(id)

                                ' Unlike the later passes, this merge does not test
                                ' HasReferenceGeometry or ActorCount first.
                                row.ReferenceGeometry.MergeActors(referencedRow.ReferenceGeometry)

                            Next

                        End If

                    End If
                End If
            Next
        End If

    End Sub


    ''' <summary>
    ''' Every row of the matched table is a starting point. A row reached through nesting is
    ''' therefore processed both inside its parent's recursion and again as a top-level row.
    ''' </summary>
    Private Sub AddReferenceGeometryRecursively(ByRef o As Model)

        Dim containerTable As Table = Nothing

        If o.Tables.Contains(Identities.GetEntityIdentityKey("")) Then

            containerTable = o.Tables(Identities.GetEntityIdentityKey(""))

            ' Each call merges into the given row only, so starting from all rows gives every row
            ' its own descendants' actors.
            For Each row In containerTable.Rows

                Call Me.MergeReferenceGeometryOfChildren(row, o)

            Next

        End If

    End Sub


    ''' <summary>
    ''' Depth-first, bottom-up merge. For each child of parentRow whose table has the matching
    ''' identity, it first recurses into the related rows of the same kind and only then merges
    ''' their geometry into parentRow, so grandchildren's actors reach the parent through the child.
    ''' There is no visited set, so it terminates only when the references contain no cycle.
    ''' </summary>
    Private Sub MergeReferenceGeometryOfChildren(ByVal parentRow As Row, ByRef o As Model)

        Dim children As ReferenceValueList = Nothing

        Dim boundedByRow As Row = Nothing

        Dim childRow As Row = Nothing

        ' First of two walks over the same children list; this one follows one reference list of
        ' each child.
        If parentRow.Helper.TryGetReferenceValueList("", children) Then

            For Each childId As ReferenceValue In children

                Dim container As Row = o.Helper.GetTableRow(childId)

                If o.Tables(childId.TableKey).Identities.Contains(Identities.GetEntityIdentityKey("")) Then

                    Dim boundedByIds As ReferenceValueList = Nothing

                    If container.Helper.TryGetReferenceValueList("", boundedByIds) Then

                        For Each boundedById As ReferenceValue In boundedByIds

                            boundedByRow = o.Helper.GetTableRow(boundedById)

                            ' Recursing before the merge below is what carries deeper geometry
                            ' upward. Merging first would copy the child's geometry before its own
                            ' children were added.
                            If boundedByRow.Table.Identities.Contains(Identities.GetEntityIdentityKey("")) Then
                                Call Me.MergeReferenceGeometryOfChildren(boundedByRow, o)
                            End If

                            If boundedByRow.HasReferenceGeometry Then

                                If boundedByRow.ReferenceGeometry.ActorCount > 0 Then
                                    parentRow.ReferenceGeometry.MergeActors(boundedByRow.ReferenceGeometry)
                                End If

                            End If

                        Next

                    End If

                End If
            Next
        End If

        ' Second walk over the children list, following a different reference list of each child
        ' with the same recurse-then-merge order.
        If parentRow.Helper.TryGetReferenceValueList("", children) Then

            For Each childId As ReferenceValue In children

                Dim container As Row = o.Helper.GetTableRow(childId)

                If o.Tables(childId.TableKey).Identities.Contains(Identities.GetEntityIdentityKey("")) Then

                    Dim containedIds As ReferenceValueList = Nothing

                    If container.Helper.TryGetReferenceValueList("", containedIds) Then

                        For Each containedId As ReferenceValue In containedIds

                            childRow = o.Helper.GetTableRow(containedId)

                            If childRow.Table.Identities.Contains(Identities.GetEntityIdentityKey("")) Then
                                Call Me.MergeReferenceGeometryOfChildren(childRow, o)
                            End If

                            ' AndAlso short-circuits, so ActorCount is never read on a row without
                            ' reference geometry.
                            If childRow.HasReferenceGeometry AndAlso childRow.ReferenceGeometry.ActorCount > 0 Then
                                parentRow.ReferenceGeometry.MergeActors(childRow.ReferenceGeometry)
                            End If

                        Next

                    End If

                End If
            Next
        End If

    End Sub


    ''' <summary>
    ''' Final pass over the table with identity 1.1. It follows 2.9 references to rows in tables
    ''' with identity 1.2, then their 3.5 lists, merging actor-bearing geometry into the element
    ''' row. Running last, it sees everything the earlier passes merged.
    ''' </summary>
    Private Sub AddReferenceGeometryForAllContainers(ByRef o As Model)

        Dim references As ReferenceValueList = Nothing

        Dim elementsTable As Table = Nothing


        If o.Tables.Contains(Identities.GetEntityIdentityKey(1.1)) Then

            elementsTable = o.Tables(Identities.GetEntityIdentityKey(1.1))


            references = Nothing

            For Each row In elementsTable.Rows

                If row.Helper.TryGetReferenceValueList(2.9, references) Then

                    For Each idValue As ReferenceValue In references

                        Dim container = o.Helper.GetTableRow(idValue)

                        ' Referenced rows in tables without identity 1.2 are ignored, though
                        ' GetTableRow has already been called for them.
                        If o.Tables(idValue.TableKey).Identities.Contains(Identities.GetEntityIdentityKey(1.2)) Then

                            Dim boundedByIds As ReferenceValueList = Nothing
                            If container.Helper.TryGetReferenceValueList(3.5, boundedByIds) Then

                                For Each boundedById As ReferenceValue In boundedByIds

                                    Dim boundedByRow As Row = o.Helper.GetTableRow(boundedById)

                                    ' Skipping here guards the ActorCount read below on rows
                                    ' without reference geometry.
                                    If Not boundedByRow.HasReferenceGeometry Then Continue For

                                    If boundedByRow.ReferenceGeometry.ActorCount > 0 Then
                                        row.ReferenceGeometry.MergeActors(boundedByRow.ReferenceGeometry)
                                    End If

                                Next
                            End If

                        End If
                    Next
                End If
            Next
        End If


    End Sub

#End Region

#Region "Header"

    ''' <summary>
    ''' A new Guid is built on each read, but from a constant string, so every instance and call
    ''' reports the same identity.
    ''' </summary>
    Public ReadOnly Property Guid As System.Guid Implements ITemplateModule.Guid
        Get
            Return New Guid("{838E5B12-DDC3-40c4-8A35-F83CFA7FAAC0}")
        End Get
    End Property

    Public ReadOnly Property Name As String Implements ITemplateModule.Name
        Get
            Return "IFC2x3 Reference Geometry consolidation"
        End Get
    End Property

    Public ReadOnly Property Description As String Implements ITemplateModule.Description
        Get
            Return "Consolidates Reference Geometry of IfcSpaces to contained Elements. Consolidates Reference Geometry from IfcObjectPlacement to all contained Objects. Reduces RG to max. 100%"
        End Get
    End Property

    Public ReadOnly Property Enabled As Boolean Implements ITemplateModule.Enabled
        Get
            ' Constant False, independent of the model or of what Apply would change.
            Return False
        End Get
    End Property

    Public ReadOnly Property Image As System.Drawing.Bitmap Implements ITemplateModule.Image
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property ModelChanged As Boolean Implements ITemplateModule.ModelChanged
        Get
            ' The three change flags are constant True, regardless of whether Apply found any
            ' matching table or merged anything.
            Return True
        End Get
    End Property

    Public ReadOnly Property ModelViewChanged As Boolean Implements ITemplateModule.ModelViewChanged
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property ReferenceGeometryChanged As Boolean Implements ITemplateModule.ReferenceGeometryChanged
        Get
            Return True
        End Get
    End Property

#End Region

End Class
