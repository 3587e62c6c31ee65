' Turns strings and numbers into pinned memory addresses for native engine calls, and picks which
' rows and cells of the model go into the export. GetPinnedAddress pins a value and keeps the pin
' in PinnedAddresses. The string helpers first run their input through NormalizeSeparators, then
' encode it and pin the result through GetPinnedAddress. Every address handed out stays valid
' until ReleasePinnedAddresses runs, so that call must come only after the engine has read the
' addresses. The row helpers use the table's classifications, its reference columns and the nine
' identity columns of MainTable, and pass each accepted cell to WriteCell.
Namespace IfcExport
Partial Friend NotInheritable Class IfcExporter

    ''' <summary>
    ''' Returns False when the row's table lacks the ClassKey classification, when the column is not
    ''' a reference column, or when an object_assign_rels column points at a row in one of four
    ''' excluded tables; otherwise True. If TryGetReferencedRows fails, no row is checked and the
    ''' result is True.
    ''' </summary>
    Friend Function IsRowInReferenceScope(ByVal row As Belritro.simplebim.Developer.Core.DataCube.DataModel.Row,
                               ByVal hostColumn As Belritro.simplebim.Developer.Core.DataCube.DataModel.ColumnBase) As Boolean
        Dim rows As Belritro.simplebim.Developer.Core.DataCube.Query.RowCollection = Nothing

        If Not row.Table.Classifications.Contains(ClassKey) Then Return False

        ' Only Reference and ReferencedBy columns can point at other rows; every other column type
        ' is out of scope.
        If hostColumn.ColumnType <> Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.Reference AndAlso
           hostColumn.ColumnType <> Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.ReferencedBy Then
            Return False
        End If

        ' The table check below runs only for columns carrying this identity. Any other Reference
        ' or ReferencedBy column passes without looking at its targets.
        If hostColumn.Identities.Contains("http://www.simplebim.com/definitions/object_assign_rels") AndAlso
           row.Helper.TryGetReferencedRows(hostColumn, rows) Then

            ' A single referenced row in ExemptTable, SkipTableA, ActorTable or DocumentTable is
            ' enough to reject the whole column for this row. The remaining targets are not
            ' examined.
            For Each r In rows
                If r.Table Is ExemptTable OrElse r.Table Is SkipTableA OrElse
                   r.Table Is ActorTable OrElse r.Table Is DocumentTable Then
                    Return False
                End If
            Next

        End If

        Return True

    End Function

    ''' <summary>
    ''' The pins GetPinnedAddress hands out; they stay until ReleasePinnedAddresses, so each
    ''' address is still valid when the engine call it is passed to reads it.
    ''' </summary>
    Private PinnedAddresses As New List(Of System.Runtime.InteropServices.GCHandle)

    ''' <summary>
    ''' Pins the value and returns its address as a 64-bit number. The pin is recorded in
    ''' PinnedAddresses, so the address stays fixed until ReleasePinnedAddresses runs.
    ''' </summary>
    Friend Function GetPinnedAddress(ByVal value As Object) As Long
        Dim handle As System.Runtime.InteropServices.GCHandle
        ' An Int32 is widened to Int64 before pinning, so the engine always reads eight bytes. For
        ' example, 5 is pinned as an eight-byte 5.
        If TypeOf (value) Is Int32 Then value = Convert.ToInt64(value)
        handle = System.Runtime.InteropServices.GCHandle.Alloc(value, System.Runtime.InteropServices.GCHandleType.Pinned)
        Dim resultInt64 As Long = handle.AddrOfPinnedObject.ToInt64
        PinnedAddresses.Add(handle)
        Return resultInt64
    End Function

    ''' <summary>
    ''' Must run only after every engine call that reads a handed-out address has returned, because
    ''' freeing a pin lets the garbage collector move or reclaim the value.
    ''' </summary>
    Friend Sub ReleasePinnedAddresses()
        For Each handle As System.Runtime.InteropServices.GCHandle In PinnedAddresses
            handle.Free()
        Next
        ' Clearing the list after freeing means a second call frees nothing again.
        PinnedAddresses.Clear()
    End Sub

    ''' <summary>
    ''' Encodes as UTF-16 little-endian, two bytes per character, with a two-byte null terminator;
    ''' "AB" gives six bytes.
    ''' </summary>
    Friend Function GetUnicodeAddress(ByVal input As String) As Long
        ' The 32769-byte initial array is replaced by the GetBytes result on each call, so the
        ' pinned array is always exactly the encoded length. Addresses from earlier calls stay
        ' valid because each array is pinned separately.
        Static ScratchBufferA() As Byte = New Byte(32768) {}
        input = NormalizeSeparators(input)
        ' The appended null character becomes the two-byte terminator. NormalizeSeparators has
        ' already removed any null inside the text, so this is the only terminator.
        ScratchBufferA = System.Text.Encoding.Unicode.GetBytes(input & vbNullChar)
        Return GetPinnedAddress(ScratchBufferA)
    End Function

    ''' <summary>
    ''' UTF-8 form with a null terminator; "é" gives two bytes and the terminator, "A" one and the
    ''' terminator.
    ''' </summary>
    Private Function GetUtf8Address(ByVal input As String) As Long
        ' As in GetUnicodeAddress, the static array is replaced by the encoded bytes on each call.
        ' Each returned address points at its own pinned array.
        Static ScratchBufferB() As Byte = New Byte(32768) {}
        input = NormalizeSeparators(input)
        ScratchBufferB = System.Text.Encoding.UTF8.GetBytes(input & vbNullChar)
        Return GetPinnedAddress(ScratchBufferB)
    End Function

    ''' <summary>
    ''' Packs one byte per character, taken from Asc, followed by zero bytes. "AB" gives ten bytes:
    ''' 65, 66 and eight zeros. An empty string gives eight zeros.
    ''' </summary>
    Friend Function GetPackedAddress(ByVal input As String) As Long
        Dim c As Integer, i As Integer, j As Integer
        Dim buff() As Byte

        j = 0
        input = NormalizeSeparators(input)
        ' j is the last character index, so it is -1 for an empty string. In that case the loop
        ' below does not run.
        j = Len(input) - 1
        ' ReDim with upper bound j+8 gives Len(input)+8 bytes. Seven of the zeros are written
        ' below; the last byte keeps its default of zero.
        ReDim buff(j + 8)
        i = 0
        For c = 0 To j
            ' CByte throws an OverflowException if Asc returns a value outside 0 to 255. Input is
            ' therefore limited to characters with single-byte codes.
            buff(i) = CByte(Asc(Mid(input, c + 1, 1)))
            i = i + 1
        Next
        buff(i) = 0

        buff(i + 1) = 0
        buff(i + 2) = 0
        buff(i + 3) = 0

        buff(i + 4) = 0
        buff(i + 5) = 0
        buff(i + 6) = 0

        Return GetPinnedAddress(buff)

    End Function

    ''' <summary>
    ''' Removes embedded null characters, so the terminators the callers add are the only nulls. For
    ''' example, "A" &amp; vbNullChar &amp; "B" becomes "AB".
    ''' </summary>
    Private Function NormalizeSeparators(ByVal input As String) As String
        Return input.Replace(vbNullChar, "")
    End Function

    ''' <summary>
    ''' Looks up the "physical" and "default" entries in the identity's metadata and writes the cell
    ''' through WriteCell. Returns False, with a warning naming the column, only when "physical" is
    ''' missing.
    ''' </summary>
    Friend Function ApplyMetadataAttribute(ByVal modelid As Long, ByVal mv_key As Long,
                                           ByVal row As Belritro.simplebim.Developer.Core.DataCube.DataModel.Row,
                                           ByVal targetColumn As Belritro.simplebim.Developer.Core.DataCube.DataModel.ColumnBase,
                                           ByVal location As Belritro.simplebim.Developer.Core.DataCube.Identification.IdentityBase) As Boolean
        Dim fphysical As String
        Dim flocal As String

        fphysical = Nothing
        flocal = Nothing

        If Not location.Metadata.TryGetValue("physical", fphysical) Then
            Belritro.simplebim.Developer.Core.Application.ReportWarning(
                String.Format(StringLookup.StringTable.GetString(14776), targetColumn.Name))
            Return False
        End If

        ' A missing "default" entry is not an error; an empty string is passed to WriteCell
        ' instead.
        If Not location.Metadata.TryGetValue("default", flocal) Then flocal = String.Empty
        WriteCell(modelid, mv_key, row, fphysical, flocal, targetColumn)

        Return True

    End Function

    ''' <summary>
    ''' Rebuilds RowIds from the cells of MainTable that carry one of nine identities. For each
    ''' identity with a value, it builds a CellSortKey with three lookup strings and passes it to
    ''' WriteCell.
    ''' </summary>
    Friend Sub CollectMatchingIds()
        Dim identity1, identity2, identity3, identity4, identity5, identity6, identity7, identity8, identity9 As Belritro.simplebim.Developer.Core.DataCube.Identification.IdentityBase
        Dim tableView As Belritro.simplebim.Developer.Core.DataCube.DataModelView.TableView
        Dim rowId As Long
        Dim cellRef As CellSorting.CellSortKey
        Dim column1, column2, column3, column4, column5, column6, column7, column8, column9 As Belritro.simplebim.Developer.Core.DataCube.DataModelView.ColumnView

        ' RowIds is replaced rather than cleared, so any list obtained earlier keeps its old
        ' contents.
        RowIds = New System.Collections.Generic.List(Of Long)
        tableView = _modelView.InScopeTables(MainTable)
        ' The identities are looked up in a different order from the one the cells are tested in.
        ' The tests run from identity1 to identity9.
        identity1 = Belritro.simplebim.Developer.Core.Libraries.DC.Identities.GetIdentity(StringLookup.StringTable.GetString(14912), _model)
        identity5 = Belritro.simplebim.Developer.Core.Libraries.DC.Identities.GetIdentity(StringLookup.StringTable.GetString(15012), _model)
        identity9 = Belritro.simplebim.Developer.Core.Libraries.DC.Identities.GetIdentity(StringLookup.StringTable.GetString(15128), _model)
        identity2 = Belritro.simplebim.Developer.Core.Libraries.DC.Identities.GetIdentity(StringLookup.StringTable.GetString(15244), _model)
        identity3 = Belritro.simplebim.Developer.Core.Libraries.DC.Identities.GetIdentity(StringLookup.StringTable.GetString(15358), _model)
        identity4 = Belritro.simplebim.Developer.Core.Libraries.DC.Identities.GetIdentity(StringLookup.StringTable.GetString(15468), _model)
        identity7 = Belritro.simplebim.Developer.Core.Libraries.DC.Identities.GetIdentity(StringLookup.StringTable.GetString(15578), _model)
        identity6 = Belritro.simplebim.Developer.Core.Libraries.DC.Identities.GetIdentity(StringLookup.StringTable.GetString(15696), _model)
        identity8 = Belritro.simplebim.Developer.Core.Libraries.DC.Identities.GetIdentity(StringLookup.StringTable.GetString(15824), _model)
        column1 = tableView.InScopeColumns(identity1)
        column5 = tableView.InScopeColumns(identity5)
        column9 = tableView.InScopeColumns(identity9)
        column2 = tableView.InScopeColumns(identity2)
        column3 = tableView.InScopeColumns(identity3)
        column7 = tableView.InScopeColumns(identity7)
        column6 = tableView.InScopeColumns(identity6)
        column8 = tableView.InScopeColumns(identity8)
        column4 = tableView.InScopeColumns(identity4)

        For Each row In MainTable.Rows

            ' A cell is exported only when its status is HasValue; other statuses are skipped
            ' silently. When WriteCell succeeds, the rowId it leaves is appended to RowIds; when
            ' it fails, a warning is reported and nothing is added.
            If row.Cells(identity1.Key).Status = Belritro.simplebim.Developer.Core.DataCube.DataModel.CellStatus.HasValue Then
                cellRef = New CellSorting.CellSortKey(row.Cells(identity1.Key), StringLookup.StringTable.GetString(15928), StringLookup.StringTable.GetString(15944), StringLookup.StringTable.GetString(15964))
                If WriteCell(cellRef, rowId) Then
                    RowIds.Add(rowId)
                Else
                    Belritro.simplebim.Developer.Core.Application.ReportWarning(StringLookup.StringTable.GetString(15980))
                End If
            End If

            ' Same pattern as identity1, with this identity's own three lookup strings and its own
            ' warning text.
            If row.Cells(identity2.Key).Status = Belritro.simplebim.Developer.Core.DataCube.DataModel.CellStatus.HasValue Then
                cellRef = New CellSorting.CellSortKey(row.Cells(identity2.Key), StringLookup.StringTable.GetString(16076), StringLookup.StringTable.GetString(16106), StringLookup.StringTable.GetString(16126))
                If WriteCell(cellRef, rowId) Then
                    RowIds.Add(rowId)
                Else
                    Belritro.simplebim.Developer.Core.Application.ReportWarning(StringLookup.StringTable.GetString(16142))
                End If
            End If

            If row.Cells(identity3.Key).Status = Belritro.simplebim.Developer.Core.DataCube.DataModel.CellStatus.HasValue Then
                cellRef = New CellSorting.CellSortKey(row.Cells(identity3.Key), StringLookup.StringTable.GetString(16238), StringLookup.StringTable.GetString(16264), StringLookup.StringTable.GetString(16284))
                If WriteCell(cellRef, rowId) Then
                    RowIds.Add(rowId)
                Else
                    Belritro.simplebim.Developer.Core.Application.ReportWarning(StringLookup.StringTable.GetString(16300))
                End If
            End If

            If row.Cells(identity4.Key).Status = Belritro.simplebim.Developer.Core.DataCube.DataModel.CellStatus.HasValue Then
                cellRef = New CellSorting.CellSortKey(row.Cells(identity4.Key), StringLookup.StringTable.GetString(16396), StringLookup.StringTable.GetString(16422), StringLookup.StringTable.GetString(16442))
                If WriteCell(cellRef, rowId) Then
                    RowIds.Add(rowId)
                Else
                    Belritro.simplebim.Developer.Core.Application.ReportWarning(StringLookup.StringTable.GetString(16458))
                End If
            End If

            If row.Cells(identity5.Key).Status = Belritro.simplebim.Developer.Core.DataCube.DataModel.CellStatus.HasValue Then
                cellRef = New CellSorting.CellSortKey(row.Cells(identity5.Key), StringLookup.StringTable.GetString(16554), StringLookup.StringTable.GetString(16586), StringLookup.StringTable.GetString(16606))
                If WriteCell(cellRef, rowId) Then
                    RowIds.Add(rowId)
                Else
                    Belritro.simplebim.Developer.Core.Application.ReportWarning(StringLookup.StringTable.GetString(16622))
                End If
            End If

            If row.Cells(identity6.Key).Status = Belritro.simplebim.Developer.Core.DataCube.DataModel.CellStatus.HasValue Then
                cellRef = New CellSorting.CellSortKey(row.Cells(identity6.Key), StringLookup.StringTable.GetString(16718), StringLookup.StringTable.GetString(16762), StringLookup.StringTable.GetString(16782))
                If WriteCell(cellRef, rowId) Then
                    RowIds.Add(rowId)
                Else
                    Belritro.simplebim.Developer.Core.Application.ReportWarning(StringLookup.StringTable.GetString(16798))
                End If
            End If

            If row.Cells(identity7.Key).Status = Belritro.simplebim.Developer.Core.DataCube.DataModel.CellStatus.HasValue Then
                cellRef = New CellSorting.CellSortKey(row.Cells(identity7.Key), StringLookup.StringTable.GetString(16894), StringLookup.StringTable.GetString(16928), StringLookup.StringTable.GetString(16948))
                If WriteCell(cellRef, rowId) Then
                    RowIds.Add(rowId)
                Else
                    Belritro.simplebim.Developer.Core.Application.ReportWarning(StringLookup.StringTable.GetString(16964))
                End If
            End If

            If row.Cells(identity8.Key).Status = Belritro.simplebim.Developer.Core.DataCube.DataModel.CellStatus.HasValue Then
                cellRef = New CellSorting.CellSortKey(row.Cells(identity8.Key), StringLookup.StringTable.GetString(17060), StringLookup.StringTable.GetString(17080), StringLookup.StringTable.GetString(17100))
                If WriteCell(cellRef, rowId) Then
                    RowIds.Add(rowId)
                Else
                    Belritro.simplebim.Developer.Core.Application.ReportWarning(StringLookup.StringTable.GetString(17116))
                End If
            End If

            ' The last identity checked. Its result is appended after the other eight, which fixes
            ' the order of entries in RowIds for a row.
            If row.Cells(identity9.Key).Status = Belritro.simplebim.Developer.Core.DataCube.DataModel.CellStatus.HasValue Then
                cellRef = New CellSorting.CellSortKey(row.Cells(identity9.Key), StringLookup.StringTable.GetString(17212), StringLookup.StringTable.GetString(17244), StringLookup.StringTable.GetString(17264))
                If WriteCell(cellRef, rowId) Then
                    RowIds.Add(rowId)
                Else
                    Belritro.simplebim.Developer.Core.Application.ReportWarning(StringLookup.StringTable.GetString(17280))
                End If
            End If

            ' This Return ends the sub during the first pass of the loop. Only the first row of
            ' MainTable is checked.
            Return

        Next

    End Sub

End Class
End Namespace
