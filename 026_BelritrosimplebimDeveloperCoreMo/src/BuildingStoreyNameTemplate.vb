' Adds a string label column to tables that carry the building-storey classification or the
' object-definition identity, and fills it from the analogy label of rows in the aggregation
' relationship table. Both Apply entry points lead to ApplyTemplate. ApplyTemplate first maps each
' relationship row to its label. Then, for each eligible table, it follows each row's references
' through GetDoAttribute to reach a site row and looks that row up in the map. The skema identity
' field is assigned in ApplyTemplate and read by GetDoAttribute, so the search depends on
' ApplyTemplate having run first.
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Query
Imports DcClassifications = Belritro.simplebim.Developer.Core.Libraries.DC.Classifications
Imports DcIdentities = Belritro.simplebim.Developer.Core.Libraries.DC.Identities
Imports IfcClassifications = Belritro.simplebim.Developer.Core.Libraries.IFC2x3.Classifications
Imports IfcIdentities = Belritro.simplebim.Developer.Core.Libraries.IFC2x3.Identities

Public Class BuildingStoreyNameTemplate
    ''' <summary>
    ''' Assigned on each ApplyTemplate run; its key names the reference column that GetDoAttribute
    ''' follows on every row.
    ''' </summary>
    Private _skemaIdentity As SemanticIdentity

    Private _buildingStoreyNameClassification As SemanticClassification

    Public Sub Apply(modelView As ModelView)
        Dim model As Model = modelView.Model
        ApplyTemplate(model)
    End Sub

    Friend Sub Apply(o As Model)
        ApplyTemplate(o)
    End Sub

    Private Sub ApplyTemplate(ByRef o As Model)
        Dim labelDictionary As New Dictionary(Of Row, String)

        Dim buildingStoreyClassification As SemanticClassification = DcClassifications.GetClassificationIdentity(My.StringResources.BuildingStorey, o)
        Dim hierarchyKey As String = IfcClassifications.GetInheritanceHierarchyKey(My.StringResources.BuildingStorey)
        Dim key As ClassificationKey = o.Cube.Classifications(hierarchyKey).Key

        Dim relationshipTable As Table = o.Tables(IfcIdentities.GetEntityIdentityKey(My.StringResources.IfcRelAggregates))

        Dim doItemIdentity As String = IfcIdentities.GetEntityIdentityKey(My.StringResources.IfcObjectDefinition)
        Dim doIdentityItemIdentity As String = IfcIdentities.GetEntityIdentityKey(My.StringResources.IfcObjectDefinition)

        Dim labelIdentity As SemanticIdentity = DcIdentities.GetIdentity(My.StringResources.Label, o)
        ' The metadata is set before this identity is passed to Columns.Add below, so each label
        ' column is created from the updated identity.
        labelIdentity.Metadata.SetItem(My.StringResources.RelatingObject)
        _skemaIdentity = DcIdentities.GetIdentity(My.StringResources.skemaId, o)

        Dim analogyLabelColumn = CType(relationshipTable.Columns(My.StringResources.analogyLabel), StringColumn)

        ' create dictionary of do to Label
        For Each lRow As Row In relationshipTable.Rows
            ' Only relationship rows with a readable analogy label enter the map; rows that
            ' resolve to a row without an entry stay unlabelled.
            Dim label As String = String.Empty
            If lRow.Helper.TryGetString(analogyLabelColumn, label) Then
                labelDictionary.Add(lRow, label)
            End If
        Next

        Dim labelColumn As StringColumn

        For Each table As Table In o.Tables
            ' A table qualifies through either the storey classification key or the
            ' object-definition identity; tables without the skema column are skipped afterwards
            ' as well.
            If Not (table.Classifications.Contains(key) OrElse
                table.Identities.Contains(doItemIdentity) OrElse
                table.Identities.Contains(doIdentityItemIdentity)) Then
                Continue For
            End If
            If table.Columns.Contains(_skemaIdentity.Key) Then
                Dim doColumn As ReferencedByColumn = CType(table.Columns(_skemaIdentity.Key), ReferencedByColumn)

                ' A new label column with First aggregation is added to every qualifying table,
                ' reusing the same labelColumn variable per table.
                labelColumn = CType(table.Columns.Add(labelIdentity, ColumnType.String, AggregationType.First), StringColumn)

                labelColumn.Classifications.Add(buildingStoreyClassification)
                For Each row As Row In table.Rows
                    Dim lRow As Row = Nothing
                    ' A cell is written only when a site row is found and that row is a key in the
                    ' label map; otherwise the row gets no value in the new column.
                    If GetDoAttribute(row, lRow) AndAlso labelDictionary.ContainsKey(lRow) Then
                        row.Cells.Add(labelColumn.Key, labelDictionary(lRow))
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Depth-first search over rows referenced through the skema column, returning in x the first
    ''' row whose table has the IfcSite identity. Example: row R references A then S2, and A
    ''' references site row S1, so x becomes S1 before S2 is ever checked. Returns False when the
    ''' column is missing, nothing is referenced, or no branch reaches a site.
    ''' </summary>
    Private Function GetDoAttribute(o As Row, ByRef x As Row) As Boolean
        Dim doColumn As ReferencedByColumn = CType(o.Table.Columns(_skemaIdentity.Key), ReferencedByColumn)
        If doColumn Is Nothing Then
            Return False
        End If

        Dim rowCollection As RowCollection = Nothing
        If Not o.Helper.TryGetReferencedRows(doColumn, rowCollection) Then
            Return False
        End If

        For Each row As Row In rowCollection
            If row.Table.Identities.Contains(My.StringResources.IfcSite) Then
                x = row
                Return True
            Else
                ' x is assigned only just before a True return, so a failed branch leaves it
                ' untouched and the loop tries the next referenced row.
                If GetDoAttribute(row, x) Then
                    Return True
                Else
                    Continue For
                End If
            End If
        Next
        Return False
    End Function

End Class
