' Adds a layer-assignment column to every table that counts as a proxy, and fills it per row with
' the layer identifier found by walking from the row's subject to its type or occurrence, then to
' its first 3D representation and that representation's items. ApplyLayerAssignments drives the
' walk. _checkLayerAssignmentForCls follows an item's layer-assignment references, and
' _checkAvailableLayerAssignment reads the first available "identificator" string.
' TryGetStyledItemTarget resolves chains of style-assignment rows. The found flag and value travel
' ByRef through these helpers, so the first match ends the search for that row.
Imports Belritro.Simplebim.Developer.Core.DataCube.Layers
Imports Belritro.Simplebim.Developer.Core.Libraries.DC
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView

Namespace Simplebim.Developer.Core.Modules.IFC4Layers
    Public Class LayerAssignmentAndRenderingColorsTemplate
        Implements ITemplateModule

        Private _layerAssignmentTableKey As TableKey

        Public Sub New()

        End Sub

        Public ReadOnly Property Guid As System.Guid Implements ITemplateModule.Guid
            Get
                ' A fixed literal, so every instance and every run reports the same module
                ' identity.
                Return New System.Guid("2145d40c-9d9e-43e4-88ac-979c84f4e6dd")
            End Get
        End Property

        Public ReadOnly Property Name As String Implements ITemplateModule.Name
            Get
                Return "Layer assignment and rendering colors Ifc 4"
            End Get
        End Property

        Public ReadOnly Property Description As String Implements ITemplateModule.Description
            Get
                Return "Creates classification based layer assignment in given modelview." + vbCrLf + "IFC4 generic definitions."
            End Get
        End Property

        Public ReadOnly Property Enabled As Boolean Implements ITemplateModule.Enabled
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property Image As System.Drawing.Bitmap Implements ITemplateModule.Image
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Only the view's Model is used; the layer work happens entirely on model tables.
        ''' </summary>
        Public Sub Apply(modelView As ModelView) Implements ITemplateModule.Apply
            ApplyLayerAssignments(modelView.Model)
        End Sub

        ''' <summary>
        ''' Lets code in the same assembly run the same routine directly on a Model, without a view.
        ''' </summary>
        Friend Sub Apply(ByVal o As Model)
            ApplyLayerAssignments(o)
        End Sub

        ''' <summary>
        ''' Reported as True because applying always adds a column to each qualifying table.
        ''' </summary>
        Public ReadOnly Property ModelChanged As Boolean Implements ITemplateModule.ModelChanged
            Get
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
                Return False
            End Get
        End Property

        ''' <summary>
        ''' A table is treated as a proxy when its identities include one of the listed proxy
        ''' identities; any other table returns False.
        ''' </summary>
        Private Function IsProxy(ByVal t As Table) As Boolean
            If t.Identities.Contains("spf.ifcbuildingElementProxy") Then
                Return True
            End If
            If t.Identities.Contains("ifc4.ifcproxy") OrElse t.Identities.Contains("") OrElse t.Identities.Contains("") Then
                Return True
            End If
            Return False
        End Function

        Private Sub ApplyLayerAssignments(ByVal o As Model)
            ' The library hierarchy key is first resolved to this cube's own classification, whose
            ' key is then matched against each table's classifications.
            Dim proxyClassificationBaseKey = Libraries.IFC4.Classifications.GetInheritanceHierarchyKey("/materials/proxy")
            Dim proxyClassificationKey = o.Cube.Classifications(proxyClassificationBaseKey).Key
            ' The identity is marked system-provided and given a display name before any column
            ' uses it, so every added column carries that labelling.
            Dim layerAssignmentsId = Identities.GetIdentity("dc.layerassignments", o)
            layerAssignmentsId.Metadata.SetItem(SemanticMeta.IsSystemProvided)
            layerAssignmentsId.Metadata.SetItem("Identity.DisplayName", "Layer assignments")
            For Each currentTable In o.Tables
                ' A table qualifies either through the proxy classification or through IsProxy;
                ' other tables get no column at all.
                If currentTable.Classifications.Contains(proxyClassificationKey) OrElse IsProxy(currentTable) Then
                    ' Added once per qualifying table before its rows are visited, so the column
                    ' exists even when no row finds a layer.
                    Dim layerAssignmentColumn As ColumnBase = currentTable.Columns.Add(layerAssignmentsId, ColumnType.RowValue)
                    For Each currentRow In currentTable.Rows
                        Dim referencedSubject As Row = Nothing
                        Dim subjectRow As Row = Nothing
                        ' The search starts from the referenced subject when there is one;
                        ' otherwise the row is its own subject. The value is still written to
                        ' currentRow.
                        If currentRow.Helper.TryGetReferencedRow(Identities.ReferenceKeys.Subject, referencedSubject) Then
                            subjectRow = referencedSubject
                        Else
                            subjectRow = currentRow
                        End If
                        Dim contextRows As RowCollection = Nothing
                        Dim rigorousRow As Row = Nothing
                        Dim referencedRows As RowCollection = Nothing
                        ' These are reset for each row. resultFound and layerAssignmentValue are
                        ' passed ByRef to the helpers, which set them on the first match.
                        Dim layerAssignmentValue = String.Empty
                        Dim resultFound = False
                        ' InstanceOf is tried first and IsOccurrenceOf only if it fails; a subject
                        ' with neither gets no cell.
                        If subjectRow.Helper.TryGetReferencedRow(Identities.ReferenceKeys.InstanceOf, rigorousRow) OrElse subjectRow.Helper.TryGetReferencedRow(Identities.ReferenceKeys.IsOccurrenceOf, rigorousRow) Then
                            If rigorousRow.Helper.TryGetReferencedRows(Identities.ReferenceKeys.IsRepresentedBy, referencedRows) Then
                                For Each representation In referencedRows
                                    ' Representations without a 3D identifier are skipped, so the
                                    ' Exit For at the end of the loop body applies to the first 3D
                                    ' one.
                                    If Not Libraries.IFC4.IfcHelper.Has3DRepresentationIdentifier(representation) Then Continue For
                                    Dim representationItems As RowCollection = Nothing
                                    If representation.Helper.TryGetReferencedRows(Identities.ReferenceKeys.HasRepresentationItems, representationItems) Then
                                        For Each representationItem In representationItems
                                            ' For a mapped item, the chain is item, then
                                            ' representation map, then shape representation, and
                                            ' the layer check runs on that shape representation.
                                            ' Its items collection is only fetched as a
                                            ' precondition for the check.
                                            If representationItem.Table.Identities.Contains("ifc4.ifcmappeditem") Then
                                                Dim ifcrepresentationMap As Row = Nothing
                                                If representationItem.Helper.TryGetReferencedRow("ifc4:mappedrepresentation", ifcrepresentationMap) Then
                                                    'mapped representation series
                                                    Dim shapeRepresentation As Row = Nothing
                                                    If ifcrepresentationMap.Helper.TryGetReferencedRow("_ref:ifc4:mapped_representation:", shapeRepresentation) Then
                                                        Dim ifcrepresentationitems As RowCollection = Nothing
                                                        If shapeRepresentation.Helper.TryGetReferencedRows(Identities.ReferenceKeys.HasRepresentationItems, ifcrepresentationitems) AndAlso Not resultFound Then
                                                            _checkLayerAssignmentForCls(subjectRow, layerAssignmentColumn, shapeRepresentation, resultFound, layerAssignmentValue)
                                                        End If
                                                    End If
                                                End If
                                            Else
                                                ' For style-assignment items, the check runs on the
                                                ' row that TryGetStyledItemTarget resolves after
                                                ' skipping the chained style assignments.
                                                If representationItem.Table.Identities.Contains("ifc4.ifcpresentationstyleassignment") OrElse representationItem.Table.Identities.Contains("") Then
                                                    Dim styledTarget As Row = Nothing
                                                    If TryGetStyledItemTarget(representationItem, styledTarget) AndAlso Not resultFound Then
                                                        _checkLayerAssignmentForCls(subjectRow, layerAssignmentColumn, styledTarget, resultFound, layerAssignmentValue)
                                                    End If
                                                End If
                                            End If
                                            ' Whatever the item's kind, if nothing has matched yet
                                            ' the item itself is checked, so a layer assigned
                                            ' directly to the item still counts.
                                            If Not resultFound Then
                                                _checkLayerAssignmentForCls(subjectRow, layerAssignmentColumn, representationItem, resultFound, layerAssignmentValue)
                                            End If
                                            If resultFound Then
                                                Exit For
                                            End If
                                        Next
                                    End If
                                    ' When no item gives a layer, the rows referenced under the
                                    ' representations-in-context key are read directly for an
                                    ' identificator.
                                    If Not resultFound Then
                                        If representation.Helper.TryGetReferencedRows("_ref:ifc4:representations_in_context:", contextRows) Then
                                            _checkAvailableLayerAssignment(subjectRow, layerAssignmentColumn, resultFound, layerAssignmentValue, contextRows)
                                        End If
                                    End If
                                    ' Unconditional, so only the first representation that passes
                                    ' the 3D check is ever examined.
                                    Exit For
                                Next
                            End If
                        End If
                        ' A cell is written only on a match; unmatched rows keep no value in the
                        ' new column.
                        If resultFound Then
                            currentRow.Cells.Add(layerAssignmentColumn.Key, layerAssignmentValue)
                        End If
                    Next
                End If
            Next
        End Sub

        ''' <summary>
        ''' Follows one referenced row at a time. While the referenced row's table has a
        ''' style-assignment identity, it recurses from that row; the first other row becomes the
        ''' target. It returns False as soon as a step has no reference. For example, item →
        ''' assignment → shape yields shape.
        ''' </summary>
        Private Function TryGetStyledItemTarget(ByVal itemRow As Row, ByRef targetRow As Row) As Boolean
            Dim referencedRow As Row = Nothing
            If Not itemRow.Helper.TryGetReferencedRow("", referencedRow) Then
                Return False
            End If
            If referencedRow.Table.Identities.Contains("ifc4.ifcpresentationstyleassignment") OrElse referencedRow.Table.Identities.Contains("") Then
                Return TryGetStyledItemTarget(referencedRow, targetRow)
            End If
            targetRow = referencedRow
            Return True
        End Function

        ''' <summary>
        ''' Walks the rows in order and stops at the first one with an "identificator" string. For
        ''' rows [A without it, B with "L1"], the value becomes "L1" and resultFound becomes True.
        ''' An empty collection, or a flag already True, leaves both unchanged.
        ''' </summary>
        Private Sub _checkAvailableLayerAssignment(ByVal rowWithSubject As Row, ByVal layerAssignmentColumn As ColumnBase, ByRef resultFound As Boolean, ByRef layerAssignmentValue As String, ByVal referencedRows As RowCollection)
            For Each layer In referencedRows
                If Not resultFound AndAlso layer.Helper.TryGetString("identificator", layerAssignmentValue) Then
                    resultFound = True
                End If
                If resultFound Then
                    Exit Sub
                End If
            Next
        End Sub

        Private Sub _checkLayerAssignmentForCls(ByVal rowWithSubject As Row, ByVal layerAssignmentColumn As ColumnBase, ByVal itemRow As Row, ByRef resultFound As Boolean, ByRef layerAssignmentValue As String)
            Dim referencedByrows As RowCollection = Nothing
            ' Takes the rows that reference this item through layer assignments and reads their
            ' identifiers. With no such rows, the flag and value are left as they were.
            If itemRow.Helper.TryGetReferencedRows("_ref:ifc4:layer_assignments:", referencedByrows) Then
                _checkAvailableLayerAssignment(rowWithSubject, layerAssignmentColumn, resultFound, layerAssignmentValue, referencedByrows)
            End If
        End Sub
    End Class
End Namespace
