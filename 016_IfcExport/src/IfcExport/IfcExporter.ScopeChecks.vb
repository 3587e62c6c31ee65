' Holds the yes/no predicates the exporter uses to decide which tables, columns, rows and
' referenced cells take part in export. Most compare a table or column by reference against fields
' of the class, or look for classification and identity keys on it. Reference checks work in two
' stages. A target is first sought among the in-scope rows of _modelView and, failing that, in the
' whole _model. A target in a table carrying UnitClassKey is then kept only when
' RowReferencesClassifiedRow finds a classified row through the target's version and jump
' reference lists. IsStrictMode and SkipValidation, shared with the rest of the class, change
' those outcomes.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.Libraries.IFC4

Namespace IfcExport

    Partial Friend NotInheritable Class IfcExporter


#Region "2. Data Extractors"

        ''' <summary>
        ''' Returns true, if the row references rows of a classified table
        ''' </summary>
        Private Function RowReferencesClassifiedRow(ByVal cv_crRow As Row) As Boolean

            ' crvJumpTarget is declared outside the loop and reused for every jump lookup; only
            ' the flag set from it is read afterwards.
            Dim crvJumpTarget As RowView = Nothing
            Dim crlVersionValues As ReferenceValueList = Nothing
            Dim hasVersionRelation As Boolean = False
            Dim hasJumpRelation As Boolean = False
            Dim crlJumpValues As ReferenceValueList = Nothing

            ' An unavailable row, or any row while IsStrictMode is set, is treated as referencing
            ' nothing classified.
            If Not IsRowAvailable(cv_crRow) Then Return False

            If IsStrictMode Then Return False

            ' A row without a version reference list counts as having a version relation, so the
            ' outcome then rests on the jump list alone. With a list, at least one entry must
            ' resolve to an in-scope classified row view, and the loop does not stop at the first
            ' match.
            If cv_crRow.Helper.TryGetReferenceValueList(VersionColumn.Key, crlVersionValues) Then
                For Each crVal As ReferenceValue In crlVersionValues
                    Dim crvTarget As RowView = Nothing
                    If _modelView.TryGetInScopeRow(crVal, crvTarget) AndAlso IsClassifiedRowView(crvTarget) Then
                        hasVersionRelation = True
                    End If
                Next
            Else
                hasVersionRelation = True
            End If

            ' The jump list is found through an identity key built from two table strings; a
            ' missing list leaves hasJumpRelation False, which makes the function return False.
            If cv_crRow.Helper.TryGetReferenceValueList(Identities.GetJumpAttributeIdentityKey(
                StringLookup.StringTable.GetString(13632), StringLookup.StringTable.GetString(13692)), crlJumpValues) Then

                For Each crVal As ReferenceValue In crlJumpValues
                    If _modelView.TryGetInScopeRow(crVal, crvJumpTarget) AndAlso IsClassifiedRowView(crvJumpTarget) Then
                        hasJumpRelation = True
                    End If
                Next
            End If

            ' The net result is hasJumpRelation And (hasVersionRelation Or SkipValidation). For
            ' example, take a row whose version list has two entries, neither in scope, but whose
            ' jump list reaches one classified row: it returns True only when SkipValidation is
            ' set.
            If hasVersionRelation Then
                If Not hasJumpRelation Then Return False
                Return True
            End If

            If Not SkipValidation OrElse Not hasJumpRelation Then Return False

            Return True

        End Function

        ''' <summary>
        ''' Returns true, if the row view's table has the base classification and the row view is classified
        ''' </summary>
        Friend Function IsClassifiedRowView(ByVal cv_crvRow As RowView) As Boolean
            ' Both levels are needed: the model table must carry BaseClass, and the row view
            ' itself must pass IsClassified, called with False.
            Return cv_crvRow.Table.ModelTable.Classifications.Contains(BaseClass) AndAlso IsClassified(cv_crvRow, False)
        End Function

        ''' <summary>
        ''' Returns true, if the cell holds a reference that can be followed
        ''' </summary>
        Friend Function IsCellInScope(ByRef cv_crCell As Cell) As Boolean

            Dim targetRow As Row = Nothing
            Dim crvTarget As RowView = Nothing

            ' Only cells holding a normal value are considered; every other status is out of
            ' scope.
            If cv_crCell.Status <> CellStatus.NormalValue Then Return False

            If TypeOf cv_crCell.Value Is ReferenceValue Then

                Dim crVal As ReferenceValue = DirectCast(cv_crCell.Value, ReferenceValue)

                ' The target is first looked up among in-scope rows of the view. An exportable
                ' target is accepted at once, and a non-exportable one is rejected only when its
                ' table carries UnitClassKey and the row has no classified link.
                If _modelView.TryGetInScopeRow(crVal, crvTarget) Then
                    If CanExportView(crvTarget, False) Then Return True

                    If IsTableClassified(crvTarget.Table.ModelTable) AndAlso
                        Not RowReferencesClassifiedRow(crvTarget.ModelRow) Then
                        Return False
                    End If

                    Return True
                End If

                ' A target outside the view is resolved against the whole model. An unresolvable
                ' reference is out of scope, while a target in a table without UnitClassKey is
                ' accepted.
                If Not _model.Helper.TryGetTableRow(crVal, targetRow) Then Return False

                If Not IsTableClassified(targetRow.Table) Then Return True

                If Not RowReferencesClassifiedRow(targetRow) Then Return False

                Return True

            ElseIf TypeOf cv_crCell.Value Is ReferenceValueList Then

                Dim crlReferenceValueList As ReferenceValueList = DirectCast(cv_crCell.Value, ReferenceValueList)

                ' For a list, the first entry that passes the same checks as a single reference
                ' puts the cell in scope. Entries that resolve nowhere are skipped, so an empty
                ' list, or one with only failing entries, falls through to False.
                For Each crVal As ReferenceValue In crlReferenceValueList
                    If _modelView.TryGetInScopeRow(crVal, crvTarget) Then
                        If CanExportView(crvTarget, False) Then Return True
                        If Not IsTableClassified(crvTarget.Table.ModelTable) Then Return True
                        If RowReferencesClassifiedRow(crvTarget.ModelRow) Then Return True
                    ElseIf _model.Helper.TryGetTableRow(crVal, targetRow) Then
                        If Not IsTableClassified(targetRow.Table) Then Return True
                        If RowReferencesClassifiedRow(targetRow) Then Return True
                    End If
                Next

            End If

            ' Any value type other than a reference or a reference list ends here as out of scope.
            Return False

        End Function

        Private Function ReferencedRowMatches(ByVal cv_crRow As Row) As Boolean
            Dim crReferencedRow As Row = Nothing
            ' The row must have a referenced row through NameColumn2, and that row must itself
            ' pass RowReferencesClassifiedRow; a failed lookup gives False.
            Return cv_crRow.Helper.TryGetReferencedRow(NameColumn2, crReferencedRow) AndAlso RowReferencesClassifiedRow(crReferencedRow)
        End Function

        Friend Function HasFlatIdentity(ByVal cv_crColumn As ColumnBase) As Boolean
            ' True whenever Identities yields any flat identity for the column.
            Dim identity As IdentityBase = Identities.GetFlatIdentity(cv_crColumn)
            If identity IsNot Nothing Then
                Return True
            End If
            Return False
        End Function

        Friend Function IsIfcTableRow(ByVal cv_crRow As Row) As Boolean
            Return Identities.IsIfcTable(cv_crRow.Table)
        End Function

        Private Function HasClassificationWithoutExclusion(ByVal cv_crTable As Table) As Boolean
            ' True for UnitClassKey tables that do not also carry PrimaryClassKey.
            If cv_crTable.Classifications.Contains(UnitClassKey) AndAlso Not cv_crTable.Classifications.Contains(PrimaryClassKey) Then
                Return True
            End If
            Return False
        End Function

        Private Function HasClassificationOrIdentity(ByVal cv_crTable As Table) As Boolean
            ' Broader than IsTableClassified, because a table identity alone also qualifies.
            If cv_crTable.Classifications.Contains(UnitClassKey) OrElse
                cv_crTable.Identities.Contains(StringLookup.StringTable.GetString(13722)) Then
                Return True
            End If
            Return False
        End Function

        Friend Function IsTableClassified(ByVal cv_crTable As Table) As Boolean
            ' UnitClassKey alone is what the scope checks above treat as a classified table.
            If cv_crTable.Classifications.Contains(UnitClassKey) Then
                Return True
            End If
            Return False
        End Function

        Friend Function IsNotExcludedTable(ByVal cv_crTable As Table) As Boolean
            ' Tables are matched by reference, not by name; this set is IsAllowedTable plus
            ' MainTable.
            If cv_crTable Is MainTable Then Return True
            If cv_crTable Is SiteTable Then Return True
            If cv_crTable Is BuildingTable Then Return True
            If cv_crTable Is StoreyTable Then Return True
            Return False
        End Function

        Friend Function IsAllowedTable(ByVal cv_crTable As Table) As Boolean
            If cv_crTable Is SiteTable Then Return True
            If cv_crTable Is BuildingTable Then Return True
            If cv_crTable Is StoreyTable Then Return True
            Return False
        End Function

        Friend Function IsRestrictedTable(ByVal cv_crTable As Table) As Boolean
            If cv_crTable Is SiteTable Then Return True
            If cv_crTable Is BuildingTable Then Return True
            ' Covers the same tables as IsAllowedTable, with ColourTable added.
            If cv_crTable Is ColourTable Then Return True
            If cv_crTable Is StoreyTable Then Return True
            Return False
        End Function

        Friend Function HasClassificationKey(ByVal cv_crTable As Table) As Boolean
            Return cv_crTable.Classifications.Contains(ClassificationRoot)
        End Function

        Friend Function IsRelevantColumn(ByVal cv_crColumn As ColumnBase) As Boolean
            If cv_crColumn Is DescriptionColumn Then Return True
            If cv_crColumn Is UnitColumn Then Return True
            If cv_crColumn Is TypeColumn Then Return True
            If cv_crColumn Is StateColumn Then Return True
            If cv_crColumn Is ReferenceColumn Then Return True
            If cv_crColumn Is CodeColumn Then Return True
            If cv_crColumn Is GuidColumn Then Return True
            If cv_crColumn Is OrderColumn Then Return True
            If cv_crColumn.Identities.Contains(StringLookup.StringTable.GetString(13756)) Then Return True
            Return False
        End Function

        Friend Function IsIfcColumn(ByVal cv_crColumn As ColumnBase) As Boolean
            If Identities.IsIfcColumn(cv_crColumn) Then
                Return True
            End If
            Return False
        End Function

        Friend Function IsColumnValidForRow(ByVal cv_crColumn As ColumnBase, ByVal cv_crRow As Row) As Boolean

            ' Columns with NamedClass.Key or any of the five identities below are valid for every
            ' row, before the row is looked at.
            If cv_crColumn.Classifications.Contains(NamedClass.Key) Then Return True
            If cv_crColumn.Identities.Contains(StringLookup.StringTable.GetString(13852)) Then Return True
            If cv_crColumn.Identities.Contains(StringLookup.StringTable.GetString(13906)) Then Return True
            If cv_crColumn.Identities.Contains(StringLookup.StringTable.GetString(13950)) Then Return True
            If cv_crColumn.Identities.Contains(StringLookup.StringTable.GetString(14002)) Then Return True
            If cv_crColumn.Identities.Contains(StringLookup.StringTable.GetString(14068)) Then Return True

            ' Any other column needs this identity and is then valid only if the row has none of
            ' the three string values. Finding any of them, whatever its content, rejects the
            ' column.
            If Not cv_crColumn.Identities.Contains(StringLookup.StringTable.GetString(14132)) Then Return False

            Dim textValue As StringValue = Nothing

            If cv_crRow.Helper.TryGetStringValue(StringLookup.StringTable.GetString(14194), textValue) Then Return False
            If cv_crRow.Helper.TryGetStringValue(StringLookup.StringTable.GetString(14256), textValue) Then Return False
            If cv_crRow.Helper.TryGetStringValue(StringLookup.StringTable.GetString(14310), textValue) Then Return False

            Return True

        End Function

        Friend Function IsRowRelevant(ByVal cv_crRow As Row) As Boolean
            ' A row is relevant when its table is one of the referenced tables or carries one of
            ' the three identities checked here.
            If cv_crRow.Table Is PresentationTable Then Return True
            If cv_crRow.Table.Identities.Contains(StringLookup.StringTable.GetString(14362)) Then Return True
            If cv_crRow.Table.Identities.Contains(StringLookup.StringTable.GetString(14416)) Then Return True
            If cv_crRow.Table Is ClassTable Then Return True
            If cv_crRow.Table Is UnitTable Then Return True
            If cv_crRow.Table.Identities.Contains(StringLookup.StringTable.GetString(14476)) Then Return True
            Return False
        End Function

        Friend Function IsInFilteredTable(ByVal cv_crRow As Row) As Boolean
            ' True for TextTable rows and for rows of any table classified with ClassKey.
            If cv_crRow.Table Is TextTable OrElse cv_crRow.Table.Classifications.Contains(ClassKey) Then
                Return True
            End If
            Return False
        End Function

        Friend Function IsApprovalOrScheduleRow(ByVal cv_crRow As Row) As Boolean
            If cv_crRow.Table Is ApprovalTable OrElse cv_crRow.Table Is ScheduleTable Then
                Return True
            End If
            Return False
        End Function

        Friend Function IsInSingleTable(ByVal cv_crRow As Row) As Boolean
            If cv_crRow.Table Is FilterTable Then
                Return True
            End If
            Return False
        End Function

        Friend Function IsInTable(ByVal cv_crRow As Row) As Boolean
            Return cv_crRow.Table Is CostTable
        End Function

        Friend Function IsSpecialColumnType(ByVal cv_crColumn As ColumnBase) As Boolean
            ' Only DateTime and TimeOfDay columns count as special.
            If cv_crColumn.ColumnType = ColumnType.DateTime OrElse cv_crColumn.ColumnType = ColumnType.TimeOfDay Then
                Return True
            End If
            Return False
        End Function

        Friend Function HasColumnClassification(ByVal cv_crvColumn As ColumnView) As Boolean
            ' The classification is checked at view level, through the column view's table,
            ' against the exporter's own Classification.
            If cv_crvColumn.Table.ColumnClassifications.HasClassification(Me.Classification, cv_crvColumn) Then
                Return True
            End If
            Return False
        End Function

        Friend Function IsMainTableLabel(ByVal cv_crRow As Row, ByVal cv_crColumn As ColumnBase) As Boolean
            If cv_crRow.Table Is MainTable AndAlso cv_crColumn Is LabelColumn Then
                Return True
            End If
            Return False
        End Function

        Friend Function IsRowColumnIncluded(ByVal cv_crRow As Row, ByVal cv_crColumn As ColumnBase) As Boolean

            ' Checks run from cheap to costly: table membership and column identity first, then
            ' the lookup of the row in the view scope. A failed lookup also excludes the pair.
            If Not IsAllowedTable(cv_crRow.Table) Then Return False

            If Not cv_crColumn.Identities.Contains(StringLookup.StringTable.GetString(14560)) Then Return False

            Dim crvRow As RowView = Nothing
            If Not _modelView.TryGetInScopeRow(cv_crRow.Reference, crvRow) Then Return False

            ' A row view carrying TertiaryClass is excluded even when every other check passes.
            If crvRow.Table.RowClassifications.HasClassification(TertiaryClass, crvRow) Then Return False

            Return True

        End Function

#End Region


    End Class


End Namespace
