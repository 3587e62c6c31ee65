' Fills each flat-table row's 3D reference geometry with the actors of the rows it references,
' following reference chains through any depth. AssignReferencedGeometry walks the table rows,
' resolves each reference to a row and passes it to CollectActorKeys. CollectActorKeys gathers
' that row's own actor keys, then recurses through CollectReferencedActorKeys, which shares a
' visited-row set so cyclic references end. The block is compiled only when the CONFIG constant
' differs from the preview value, and the class also exposes a module configuration created on
' first use.
#If CONFIG <> "PrivateDeveloperPreview" Then

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.Simplebim.Developer.Core.Progress
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.Extensions

Namespace Simplebim.Developer.Core.Modules.IFC4Layers

    ''' <summary>
    ''' Flat summary table (one row for one layer) definitions.
    ''' </summary>
    Partial Public NotInheritable Class IFCFlatLayer
        Implements Belritro.Simplebim.Developer.Core.DataCube.Layers.ILayerModule, IWithProgressReporting, IWithModuleConfiguration

        ' Classifications.
        Private _ifcFlatLayerClassficiation As Belritro.Simplebim.Developer.Core.DataCube.Identification.ClassificationBase

        ''' <summary>
        ''' Does nothing when the table lacks the reference column; rows whose reference cell holds
        ''' no value are skipped, and references that resolve to no row are ignored.
        ''' </summary>
        Private Sub AssignReferencedGeometry(flatTable As Table)
            Dim identity As SemanticIdentity
            Dim referenceColumn As ReferenceListColumn
            Dim actorKey As Actor3DKey

            identity = AttributeIdentities.GetIdentity("ReferenceColumn", flatTable.Model)
            If flatTable.Columns.Contains(identity.Key) Then
                referenceColumn = CType(flatTable.Columns(identity.Key), ReferenceListColumn)
                For Each tableRow As Row In flatTable.Rows
                    Dim rowCell As Cell = tableRow.Cells(referenceColumn.Key)
                    If rowCell.Status = CellStatus.HasValue Then
                        Dim references As ReferenceValueList = CType(rowCell.Value, ReferenceValueList)
                        For Each reference As ReferenceValue In references
                            Dim referencedRow As Row = flatTable.Model.Helper.GetTableRow(reference)
                            If referencedRow IsNot Nothing Then
                                ' A new collection is made for each reference, so keys are
                                ' deduplicated only within one referenced row's chain. Example: if
                                ' references to rows B and C both lead to actor K, AddActor
                                ' receives K twice for the same table row.
                                Dim actorKeys As New Actor3DKeyCollection
                                CollectActorKeys(referencedRow, actorKeys)
                                If actorKeys.Count > 0 Then
                                    For Each actorKey In actorKeys
                                        tableRow.ReferenceGeometry3D.AddActor(actorKey)
                                    Next
                                End If
                            End If
                        Next
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Adds the row's own keys first, then the keys reached through its references; the
        ''' Contains checks keep each key once in the collection.
        ''' </summary>
        Private Sub CollectActorKeys(sourceRow As Row, ByRef actorKeys As Actor3DKeyCollection)
            Dim actorKey As Actor3DKey

            For Each actorKey In sourceRow.ReferenceGeometry3D.ActorKeys
                If Not actorKeys.Contains(actorKey) Then
                    actorKeys.Add(actorKey)
                End If
            Next
            CollectReferencedActorKeys(sourceRow, actorKeys)
        End Sub

        Private Sub CollectReferencedActorKeys(sourceRow As Row, ByRef actorKeys As Actor3DKeyCollection)
            ' Seeding the visited set with the start row stops a chain that points back to it from
            ' re-adding its keys or recursing without end.
            CollectReferencedActorKeys(sourceRow, actorKeys, New HashSet(Of Row) From {sourceRow})
        End Sub

        Private Sub CollectReferencedActorKeys(sourceRow As Row, ByRef actorKeys As Actor3DKeyCollection, visitedRows As HashSet(Of Row))
            Dim referenceColumn As ColumnBase = Nothing
            Dim referencedRows As RowCollection = Nothing
            Dim actorKey As Actor3DKey

            ' The column is found here by its name string. A table without it, or a row whose
            ' referenced rows cannot be obtained, ends the recursion at this row.
            referenceColumn = sourceRow.Table.Columns("ReferenceColumn")
            referencedRows = Nothing
            If referenceColumn IsNot Nothing AndAlso sourceRow.Helper.TryGetReferencedRows(referenceColumn.Key, referencedRows) Then
                For Each referencedRow As Row In referencedRows
                    ' HashSet.Add returns False for a row already seen. For example, with A→B→A
                    ' the second visit to A is skipped, so each row adds keys and recurses at most
                    ' once per walk.
                    If Not visitedRows.Add(referencedRow) Then
                        Continue For
                    End If
                    For Each actorKey In referencedRow.ReferenceGeometry3D.ActorKeys
                        If Not actorKeys.Contains(actorKey) Then
                            actorKeys.Add(actorKey)
                        End If
                    Next
                    ' Depth-first: the referenced row's own references are followed before its
                    ' next sibling is handled.
                    CollectReferencedActorKeys(referencedRow, actorKeys, visitedRows)
                Next
            End If
        End Sub

        ''' <summary>
        ''' A Nothing column is ignored rather than raising an error.
        ''' </summary>
        Private Sub ClassifyColumn(column As ColumnBase)
            If column IsNot Nothing Then
                column.Classifications.Add(_ifcFlatLayerClassficiation)
            End If
        End Sub

        ''' <summary>
        ''' <see cref="ModuleConfiguration">Configuration</see> for the module.
        ''' </summary>
        Public ReadOnly Property Configuration As ModuleConfiguration Implements IWithModuleConfiguration.Configuration
            Get
                ' Created on the first read, and the same instance is returned on later reads.
                If _configuration Is Nothing Then
                    _configuration = New ModuleConfiguration
                End If
                Return _configuration
            End Get

        End Property
    End Class

End Namespace


#End If
