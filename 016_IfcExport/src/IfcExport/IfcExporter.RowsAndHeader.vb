' Turns data-cube rows into instances of an IFC engine model through SDAI calls, and writes the
' file header from a header table; the file compiles only when _simplebimModuleTypes is not
' Legacy. ExportRow2 creates one instance per row and records it in _instanceIds under the row's
' key value. That map is the state every later step reads, so a reference is written only once its
' target row has an entry. ExportAllRows then walks every exported row again to sync each column,
' and the row-search helpers follow references to rows whose table carries a given identity.
#If _simplebimModuleTypes <> "Legacy" Then

Imports Belritro.simplebim.Developer.Core.DataCube.Collections
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Query
Imports Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex.IfcEngine

Namespace IfcExport

    Partial Friend NotInheritable Class IfcExporter

        ''' <summary>
        ''' Creates the instance for one row and fills its attributes. The instance id is stored
        ''' before any attribute is set, so a recursive call reached through the related-row branch
        ''' sees this row as already exported and does not create it again.
        ''' </summary>
        Friend Sub ExportRow2(ifcModel As Long, sourceRow As Row)
            Dim cell As Cell
            Dim instance As Long
            Dim refInstance As Long
            ' measureAggregate and scaleAggregate stay 0 unless a value was appended below; the
            ' owner and child branches test that 0 to decide between creating an aggregate and
            ' appending to the existing one.
            Dim measureAggregate As Long
            Dim scaleAggregate As Long
            Dim measureAdb As Long
            Dim scaleAdb As Long

            instance = sdaiCreateInstanceBN(ifcModel, StringLookup.StringTable.GetString(12550))
            ' The related-row branch checks ContainsKey before recursing, so on that path each row
            ' reaches this Add once.
            _instanceIds.Add(sourceRow.KeyValue, instance)

            cell = sourceRow.Cells(MeasureColumn.Key)
            ' Only a DoubleValue cell is written. The cell's TypeName, upper-cased, becomes the
            ' ADB type path so the number carries that type; with no TypeName the bare REAL is
            ' appended.
            If cell.Status = CellStatus.HasValue AndAlso TypeOf cell.Value Is DoubleValue Then
                Dim measureType As String = cell.TypeName
                Dim measureValue As DoubleValue = DirectCast(cell.Value, DoubleValue)
                If measureValue IsNot Nothing Then
                    measureAggregate = sdaiCreateAggrBN(instance, StringLookup.StringTable.GetString(12584))
                    measureAdb = sdaiCreateADB(sdaiREAL, GetPinnedAddress(measureValue.Value))
                    If measureType IsNot Nothing Then
                        sdaiPutADBTypePath(measureAdb, 1, CType(GetPackedAddress(measureType.ToUpper()), IntPtr))
                    End If
                    sdaiAppend(measureAggregate, sdaiADB, measureAdb)
                End If
            End If

            ' Same steps as the measure cell, stored under a different aggregate attribute.
            cell = sourceRow.Cells(ScaleColumn.Key)
            If cell.Status = CellStatus.HasValue AndAlso TypeOf cell.Value Is DoubleValue Then
                Dim scaleType As String = cell.TypeName
                Dim scaleValue As DoubleValue = DirectCast(cell.Value, DoubleValue)
                If scaleValue IsNot Nothing Then
                    scaleAggregate = sdaiCreateAggrBN(instance, StringLookup.StringTable.GetString(12598))
                    scaleAdb = sdaiCreateADB(sdaiREAL, GetPinnedAddress(scaleValue.Value))
                    If scaleType IsNot Nothing Then
                        sdaiPutADBTypePath(scaleAdb, 1, CType(GetPackedAddress(scaleType.ToUpper()), IntPtr))
                    End If
                    sdaiAppend(scaleAggregate, sdaiADB, scaleAdb)
                End If
            End If

            SyncReferenceRows(ifcModel, sourceRow, OwnerRefs)
            SyncReferenceRows(ifcModel, sourceRow, ChildReferenceColumn)

            cell = sourceRow.Cells(FlagColumn.Key)
            If cell.Status = CellStatus.HasValue Then
                ' The flag cell is cast straight to BooleanValue, and the name cell below to
                ' StringValue, with no TypeOf check, so these columns are expected to hold only
                ' that value type.
                sdaiPutAttrBN(instance, StringLookup.StringTable.GetString(12612), sdaiBOOLEAN, DirectCast(cell.Value, BooleanValue).Value)
            End If

            cell = sourceRow.Cells(NameColumn.Key)
            If cell.Status = CellStatus.HasValue Then
                Dim nameText As String = DirectCast(cell.Value, StringValue).Value
                ' The text is passed as an enumeration value, so it has to be one of the
                ' enumeration literals of that attribute.
                sdaiPutAttrBN(instance, StringLookup.StringTable.GetString(12644), sdaiENUM, GetUtf8Address(nameText))
            End If

            cell = sourceRow.Cells(RelatedRefs.Key)
            If cell.Status = CellStatus.HasValue Then
                Dim relatedRow As Row = Nothing
                Dim relatedRef As ReferenceValue = DirectCast(cell.Value, ReferenceValue)
                ' The related row is exported first, unless it already is, so that its instance id
                ' is in _instanceIds when the lookup below runs. If no table row is found, the
                ' attribute is set only when that key was already exported.
                If _model.Helper.TryGetTableRow(relatedRef, relatedRow) AndAlso Not _instanceIds.ContainsKey(relatedRow.KeyValue) Then
                    ExportRow2(ifcModel, relatedRow)
                End If
                ' The lookup goes by the reference's RowKey value, so it finds the related
                ' instance only when that value matches the KeyValue it was stored under.
                If _instanceIds.TryGetValue(relatedRef.RowKey.Value, refInstance) Then
                    sdaiPutAttrBN(instance, StringLookup.StringTable.GetString(12688), sdaiINSTANCE, refInstance)
                End If
            End If

            ' The owner instance goes into measureAggregate. With no measure written, a new
            ' aggregate is created under another attribute name; otherwise the owner is appended
            ' after the measure ADB in the same aggregate. A target not yet exported is skipped.
            cell = sourceRow.Cells(OwnerRefs.Key)
            If cell.Status = CellStatus.HasValue Then
                Dim ownerRef As ReferenceValue = DirectCast(cell.Value, ReferenceValue)
                If _instanceIds.ContainsKey(ownerRef.RowKey.Value) Then
                    If measureAggregate = 0 Then
                        measureAggregate = sdaiCreateAggrBN(instance, StringLookup.StringTable.GetString(12712))
                        If _instanceIds.TryGetValue(ownerRef.RowKey.Value, refInstance) Then
                            sdaiAppend(measureAggregate, sdaiINSTANCE, refInstance)
                        End If
                    ElseIf _instanceIds.TryGetValue(ownerRef.RowKey.Value, refInstance) Then
                        sdaiAppend(measureAggregate, sdaiINSTANCE, refInstance)
                    End If
                End If
            End If

            ' Child references follow the owner pattern, using scaleAggregate instead.
            cell = sourceRow.Cells(ChildReferenceColumn.Key)
            If cell.Status = CellStatus.HasValue Then
                Dim childRef As ReferenceValue = DirectCast(cell.Value, ReferenceValue)
                If _instanceIds.ContainsKey(childRef.RowKey.Value) Then
                    If scaleAggregate = 0 Then
                        scaleAggregate = sdaiCreateAggrBN(instance, StringLookup.StringTable.GetString(12726))
                        If _instanceIds.TryGetValue(childRef.RowKey.Value, refInstance) Then
                            sdaiAppend(scaleAggregate, sdaiINSTANCE, refInstance)
                        End If
                    ElseIf _instanceIds.TryGetValue(childRef.RowKey.Value, refInstance) Then
                        sdaiAppend(scaleAggregate, sdaiINSTANCE, refInstance)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Second pass: each column of every row that already has an instance is handed to
        ''' SyncReferenceCell. Rows without an entry in _instanceIds are skipped, so nothing happens
        ''' here until ExportRow2 has run for those rows.
        ''' </summary>
        Friend Sub ExportAllRows()
            Dim instance As Long

            For Each modelTable As Table In _model.Tables
                For Each dataRow As Row In modelTable.Rows
                    If _instanceIds.TryGetValue(dataRow.KeyValue, instance) Then
                        For Each column As ColumnBase In dataRow.Table.Columns
                            SyncReferenceCell(instance, dataRow, column)
                        Next
                    End If
                Next
            Next
        End Sub

        ''' <summary>
        ''' Gathers, without duplicates by Key, the rows reached from exported source rows through
        ''' TryFindReferencedRow. For example, three exported rows that all lead to the same row
        ''' give a collection of one and True. When nothing is found it returns False and leaves
        ''' result untouched.
        ''' </summary>
        Private Function TryCollectRows(rows As RowCollection, ByRef result As RowCollection) As Boolean
            Dim collected As New RowCollection
            Dim referencedRow As Row = Nothing

            For Each sourceRow As Row In rows
                If _instanceIds.ContainsKey(sourceRow.KeyValue) Then
                    If TryFindReferencedRow(sourceRow, referencedRow) AndAlso Not collected.ContainsKey(referencedRow.Key) Then
                        collected.Add(referencedRow)
                    End If
                End If
            Next

            If collected.Count > 0 Then
                result = collected
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Gives FindRowByIdentity a Try shape with a fixed identity; result is assigned only on
        ''' success.
        ''' </summary>
        Private Function TryFindReferencedRow(sourceRow As Row, ByRef result As Row) As Boolean
            Dim foundRow As Row = Nothing

            foundRow = FindRowByIdentity(sourceRow, StringLookup.StringTable.GetString(12740))
            If foundRow IsNot Nothing Then
                result = foundRow
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Depth-first search along one reference name. The first referenced row is returned if its
        ''' table carries the identity; otherwise the search recurses from that row. The loop
        ''' returns on its first pass, so at each level only the first referenced row is followed. A
        ''' failed lookup or an empty collection yields Nothing.
        ''' </summary>
        Private Function FindRowByIdentity(sourceRow As Row, identity As String) As Row
            Dim referencedRows As RowCollection = Nothing
            Dim foundRow As Row = Nothing

            If Not sourceRow.Helper.TryGetReferencedRows(StringLookup.StringTable.GetString(12776), referencedRows) Then
                Return Nothing
            End If

            For Each referencedRow As Row In referencedRows
                If referencedRow.Table.Identities.Contains(identity) Then
                    foundRow = referencedRow
                Else
                    foundRow = FindRowByIdentity(referencedRow, identity)
                End If
                Return foundRow
            Next

            Return Nothing
        End Function

        ''' <summary>
        ''' Writes header items 0 to 9, each at subindex 0, from the first row of the header table
        ''' only, because Exit For ends the loop after one row. An empty table writes nothing.
        ''' </summary>
        Friend Sub WriteFileHeader(ifcModel As Long)
            Dim headerTable As Table
            Dim headerValue As String
            Dim headerRow As Row

            ' The table is found by identity; when it is missing, an error is reported and no
            ' header item is written.
            headerTable = _model.Tables(Belritro.simplebim.Developer.Core.Libraries.DC.Identities.GetIdentity(StringLookup.StringTable.GetString(12808), _model))
            If headerTable Is Nothing Then
                Belritro.simplebim.Developer.Core.Application.ReportError(StringLookup.StringTable.GetString(12832))
                Return
            End If

            For Each headerRow In headerTable.Rows
                headerValue = headerRow.Helper.GetString(StringLookup.StringTable.GetString(12956))
                WriteHeaderItem(ifcModel, 0, 0, headerValue)

                headerValue = headerRow.Helper.GetString(StringLookup.StringTable.GetString(13020))
                WriteHeaderItem(ifcModel, 1, 0, headerValue)

                headerValue = headerRow.Helper.GetString(StringLookup.StringTable.GetString(13100))
                ' Item 2 merges the row's text with GetModelLicense. Blank text takes the license
                ' alone; otherwise the two are combined with a format string when the license is
                ' not blank. Text present with a blank license is kept unchanged.
                If String.IsNullOrWhiteSpace(headerValue) Then
                    headerValue = GetModelLicense()
                ElseIf Not String.IsNullOrWhiteSpace(GetModelLicense()) Then
                    headerValue = String.Format(StringLookup.StringTable.GetString(13150), headerValue, GetModelLicense())
                End If
                WriteHeaderItem(ifcModel, 2, 0, headerValue)

                headerValue = headerRow.Helper.GetString(StringLookup.StringTable.GetString(13168))
                ' Only Nothing is replaced by the current UTC time. Any other value is kept,
                ' unlike the whitespace test used for item 2.
                If headerValue Is Nothing Then
                    headerValue = DateTime.UtcNow.ToString(StringLookup.StringTable.GetString(13228))
                End If
                ' This item goes through SetSPFFHeaderItem with sdaiSTRING instead of
                ' WriteHeaderItem.
                SetSPFFHeaderItem(ifcModel, 3, 0, sdaiSTRING, GetUtf8Address(headerValue))

                headerValue = headerRow.Helper.GetString(StringLookup.StringTable.GetString(13234))
                WriteHeaderItem(ifcModel, 4, 0, headerValue)

                headerValue = headerRow.Helper.GetString(StringLookup.StringTable.GetString(13288))
                WriteHeaderItem(ifcModel, 5, 0, headerValue)

                headerValue = headerRow.Helper.GetString(StringLookup.StringTable.GetString(13354))
                WriteHeaderItem(ifcModel, 6, 0, headerValue)

                headerValue = headerRow.Helper.GetString(StringLookup.StringTable.GetString(13434))
                WriteHeaderItem(ifcModel, 7, 0, headerValue)

                headerValue = headerRow.Helper.GetString(StringLookup.StringTable.GetString(13510))
                WriteHeaderItem(ifcModel, 8, 0, headerValue)

                headerValue = headerRow.Helper.GetString(StringLookup.StringTable.GetString(13578))
                WriteHeaderItem(ifcModel, 9, 0, headerValue)
                Exit For
            Next
        End Sub

        ''' <summary>
        ''' A view can be exported only when its model table passes HasClassificationOrIdentity and
        ''' the view carries the exporter's Classification.
        ''' </summary>
        Friend Function CanExportView(view As RowView, includeAll As Boolean) As Boolean
            If Not HasClassificationOrIdentity(view.Table.ModelTable) Then
                Return False
            End If
            Return IsClassified(view, includeAll)
        End Function

        ''' <summary>
        ''' True exactly when the view's table records the exporter's Classification for this view.
        ''' </summary>
        Friend Function IsClassified(view As RowView, includeAll As Boolean) As Boolean
            If view.Table.RowClassifications.HasClassification(Classification, view) Then
                Return True
            End If
            Return False
        End Function

    End Class

End Namespace

#End If
