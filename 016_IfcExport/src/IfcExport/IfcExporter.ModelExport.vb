' Writes grouping records into the IFC model through the SDAI calls of the IFC engine, using
' entity and attribute names read from the string table. ExportModel gathers every id in RowIds
' under one new object and relates that object to a single exported main-table row, then discards
' RowIds. ExportTableRows2 scans a named in-scope table and picks out rows that reference already
' exported instances and carry text. It passes each such row to ExportRowReferences, which builds
' a property set filled by AppendCellValue and relates it to those instances. Each row is looked
' up in _instanceIds, so these methods only give useful output after the instances have been
' exported.
Imports CellSorting
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.DataCube.Collections
Imports Belritro.simplebim.Developer.Core.DataCube.Query
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.Libraries.DC
Imports Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex.IfcEngine


Namespace IfcExport

    Partial Friend NotInheritable Class IfcExporter


        Friend Sub ExportModel()
            Dim RelationId As Long
            Dim ObjectId As Long
            Dim ObjectListId As Long
            Dim RelatedListId As Long

            ' A missing or empty RowIds writes nothing, and no relation or object is created.
            If RowIds Is Nothing Then Return
            If RowIds.Count = 0 Then Return

            RelationId = sdaiCreateInstanceBN(_modelHandle, StringLookup.StringTable.GetString(17376))
            AssignGlobalId(RelationId)
            ' Both new instances get global ids before any other attribute is set; the object also
            ' gets a name, a description and the owner handle.
            ObjectId = sdaiCreateInstanceBN(_modelHandle, StringLookup.StringTable.GetString(17430))

            AssignGlobalId(ObjectId)
            WriteNameAndDescription(ObjectId, StringLookup.StringTable.GetString(17462), StringLookup.StringTable.GetString(17474))
            sdaiPutAttrBN(ObjectId, StringLookup.StringTable.GetString(17528), sdaiINSTANCE, _ownerHandle)
            ObjectListId = sdaiCreateAggrBN(ObjectId, StringLookup.StringTable.GetString(17556))

            ' Every collected id is appended as an instance reference, so RowIds must hold handles
            ' that already exist in _modelHandle.
            For Each CurrentId As Long In RowIds
                sdaiAppend(ObjectListId, sdaiINSTANCE, CurrentId)
            Next

            sdaiPutAttrBN(RelationId, StringLookup.StringTable.GetString(17586), sdaiINSTANCE, _ownerHandle)
            RelatedListId = sdaiCreateAggrBN(RelationId, StringLookup.StringTable.GetString(17614))

            ' Exit For keeps only the first main-table row that has an exported instance. For
            ' example, with rows A (not exported), B (instance 42) and C (instance 43), the
            ' related list holds just 42. If no row matches, the list stays empty.
            For Each CurrentRow As Row In MainTable.Rows
                If _instanceIds.ContainsKey(CurrentRow.KeyValue) Then
                    sdaiAppend(RelatedListId, sdaiINSTANCE, _instanceIds(CurrentRow.KeyValue))
                    Exit For
                End If
            Next

            sdaiPutAttrBN(RelationId, StringLookup.StringTable.GetString(17646), sdaiINSTANCE, ObjectId)

            ' Clearing RowIds and setting it to Nothing makes a second call return at the null
            ' check, so the group is written at most once.
            RowIds.Clear()
            RowIds = Nothing

        End Sub


        Friend Sub ExportTableRows2()
            Dim SourceTableView As TableView
            Dim FirstIdentity As IdentityBase
            Dim SecondIdentity As IdentityBase

            SourceTableView = _modelView.InScopeTables(StringLookup.StringTable.GetString(17702))

            ' Export is skipped when the source table is not in scope or when GetIsUserDefined
            ' returns False.
            If SourceTableView Is Nothing Then Return

            If Not GetIsUserDefined() Then Return

            FirstIdentity = Identities.GetIdentity(StringLookup.StringTable.GetString(17726), _model)
            SecondIdentity = Identities.GetIdentity(StringLookup.StringTable.GetString(17818), _model)

            For Each CurrentRow As Row In SourceTableView.ModelTable.Rows
                Dim ReferencedRows As RowCollection = Nothing
                Dim MatchingRows As New RowCollection()
                Dim HasMatch As Boolean = False
                Dim HasText As Boolean = False

                ' Only referenced rows that already have an entry in _instanceIds are kept, so
                ' ExportRowReferences can index _instanceIds without a missing key.
                If CurrentRow.Helper.TryGetReferencedRows(StringLookup.StringTable.GetString(17910), ReferencedRows) Then
                    For Each ReferencedRow As Row In ReferencedRows
                        If _instanceIds.ContainsKey(ReferencedRow.KeyValue) Then
                            HasMatch = True
                            MatchingRows.Add(ReferencedRow)
                        End If
                    Next
                End If

                If HasMatch Then
                    Dim FirstText As String = String.Empty
                    Dim SecondText As String = String.Empty

                    ' HasText is set when either read succeeds, even if the string read is empty.
                    ' AppendCellValue then skips any empty text on its own.
                    If CurrentRow.Helper.TryGetString(StringLookup.StringTable.GetString(17940), FirstText) Then
                        HasText = True
                    End If
                    If CurrentRow.Helper.TryGetString(StringLookup.StringTable.GetString(17990), SecondText) Then
                        HasText = True
                    End If

                    If HasText Then
                        ExportRowReferences(CurrentRow, MatchingRows, FirstText, SecondText)
                    End If
                End If
            Next

        End Sub


        Friend Sub ExportRowReferences(ByVal SourceRow As Row, ByVal MatchingRows As RowCollection, ByVal FirstText As String, ByVal SecondText As String)
            Dim RelationId As Long
            Dim PropertySetId As Long
            Dim PropertyListId As Long
            Dim RelatedListId As Long

            ' One relation and one property set are created per source row, each with its own
            ' global id and the shared owner handle.
            RelationId = sdaiCreateInstanceBN(_modelHandle, StringLookup.StringTable.GetString(18050))

            AssignGlobalId(RelationId)

            PropertySetId = sdaiCreateInstanceBN(_modelHandle, StringLookup.StringTable.GetString(18104))
            AssignGlobalId(PropertySetId)
            WriteNameAndDescription(PropertySetId, StringLookup.StringTable.GetString(18136), StringLookup.StringTable.GetString(18148))
            sdaiPutAttrBN(PropertySetId, StringLookup.StringTable.GetString(18182), sdaiINSTANCE, _ownerHandle)
            PropertyListId = sdaiCreateAggrBN(PropertySetId, StringLookup.StringTable.GetString(18210))

            AppendCellValue(SourceRow, PropertyListId, FirstText, SecondText)

            sdaiPutAttrBN(RelationId, StringLookup.StringTable.GetString(18240), sdaiINSTANCE, _ownerHandle)
            RelatedListId = sdaiCreateAggrBN(RelationId, StringLookup.StringTable.GetString(18268))

            ' Every matching row becomes one related instance, in the order the rows were
            ' collected.
            For Each MatchingRow As Row In MatchingRows
                sdaiAppend(RelatedListId, sdaiINSTANCE, _instanceIds(MatchingRow.KeyValue))
            Next

            sdaiPutAttrBN(RelationId, StringLookup.StringTable.GetString(18300), sdaiINSTANCE, PropertySetId)

        End Sub


        ''' <summary>
        ''' FirstText and SecondText only decide which of the two cells is written. The values
        ''' themselves come from SourceRow.Cells through CellSortKey and WriteCell.
        ''' </summary>
        Friend Sub AppendCellValue(ByVal SourceRow As Row, ByVal ListId As Long, ByVal FirstText As String, ByVal SecondText As String)
            Dim CellValueId As Long
            Dim CurrentCellKey As CellSortKey

            CellValueId = 0

            If Not String.IsNullOrEmpty(FirstText) Then
                CurrentCellKey = New CellSortKey(SourceRow.Cells(StringLookup.StringTable.GetString(18356)), StringLookup.StringTable.GetString(18406), StringLookup.StringTable.GetString(18428), StringLookup.StringTable.GetString(18448))
                ' On success, CellValueId is appended to the list. On failure, a warning is
                ' reported and the list is left unchanged, so the property set may end up with
                ' zero, one or two entries.
                If WriteCell(CurrentCellKey, CellValueId) Then
                    sdaiAppend(ListId, sdaiINSTANCE, CellValueId)
                Else
                    Belritro.simplebim.Developer.Core.Application.ReportWarning(StringLookup.StringTable.GetString(18464))
                End If
            End If

            If Not String.IsNullOrEmpty(SecondText) Then
                CurrentCellKey = New CellSortKey(SourceRow.Cells(StringLookup.StringTable.GetString(18560)), StringLookup.StringTable.GetString(18620), StringLookup.StringTable.GetString(18642), StringLookup.StringTable.GetString(18662))
                ' CellValueId is reused from the first block, and only the result of WriteCell
                ' decides whether it is appended here.
                If WriteCell(CurrentCellKey, CellValueId) Then
                    sdaiAppend(ListId, sdaiINSTANCE, CellValueId)
                Else
                    Belritro.simplebim.Developer.Core.Application.ReportWarning(StringLookup.StringTable.GetString(18678))
                End If
            End If

        End Sub

    End Class

End Namespace
