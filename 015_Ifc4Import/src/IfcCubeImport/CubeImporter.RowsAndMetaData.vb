' Helpers for a partial importer class that turns an opened IFC model into rows of a data cube.
' ReadRowKey and AddRowForCode both build row numbers as _maxRowKey plus a line number, so keys
' from this model follow a shared offset. FillMetaData reads header items through _modelHandle
' into one row, marking missing items Unavailable and reporting a warning, then adds an MD5
' checksum from ComputeFileHash. AddRowForCode picks a target table and a type label by testing a
' code against importer fields in a fixed order. BuildGeometryIndex sets up empty lookup
' dictionaries that are keyed by line, one set per slot.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports Belritro.GeometryServices
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex
Imports Belritro.simplebim.Developer.Core.Units
Imports IfcInterop

Namespace IfcCubeImport

    Partial Friend Class CubeImporter
        Implements Belritro.simplebim.Developer.Core.Progress.IWithProgressReporting

#Region "Class Data"

        ''' <summary>
        ''' Offset added to every line number to form a row number, both in ReadRowKey and in
        ''' AddRowForCode. Rows keyed from the same line therefore line up as long as this value
        ''' does not change between the two calls.
        ''' </summary>
        Private _maxRowKey As Long
#End Region

#Region "Helpers"
        ''' <summary>
        ''' Fills slots 0 to 254 of geometryIndex, so the array needs at least 255 elements. Each
        ''' slot gets its own outer dictionary that maps a line key to a new, empty inner
        ''' dictionary. The keys are every key of _hasReferenceFlags, then rootLine, then firstLine
        ''' and secondLine. Dictionary.Add throws ArgumentException if any of these keys repeat, for
        ''' example if rootLine is also a _hasReferenceFlags key.
        ''' </summary>
        Private Sub BuildGeometryIndex(ByVal geometryIndex As Dictionary(Of Long, Dictionary(Of ArrayKeys.ArrayKey, ReferenceGeometryItemKey))(), ByVal rootLine As Long, ByVal firstLine As Long, ByVal secondLine As Long)
            Dim index As Integer
            Dim key As Long

            ' The bounds are inclusive, giving 255 iterations; inner dictionaries are created per
            ' slot, so no slot shares state with another.
            For index = 0 To 254
                geometryIndex(index) = New Dictionary(Of Long, Dictionary(Of ArrayKeys.ArrayKey, ReferenceGeometryItemKey))()

                For Each key In _hasReferenceFlags.Keys
                    Dim newDict As New Dictionary(Of ArrayKeys.ArrayKey, ReferenceGeometryItemKey)
                    geometryIndex(index).Add(key, newDict)
                Next

                Dim newDictRoot As New Dictionary(Of ArrayKeys.ArrayKey, ReferenceGeometryItemKey)
                geometryIndex(index).Add(rootLine, newDictRoot)

                ' A zero firstLine skips both extra keys, so secondLine is added only together
                ' with a non-zero firstLine, whatever its own value.
                If firstLine <> 0 Then
                    Dim newDictFirst As New Dictionary(Of ArrayKeys.ArrayKey, ReferenceGeometryItemKey)
                    geometryIndex(index).Add(firstLine, newDictFirst)

                    Dim newDictSecond As New Dictionary(Of ArrayKeys.ArrayKey, ReferenceGeometryItemKey)
                    geometryIndex(index).Add(secondLine, newDictSecond)
                End If
            Next
        End Sub

        Private Function ReadRowKey(ByVal entity As Long) As RowKey
            Dim row As Long = 0

            row = IfcEngine.internalGetP21Line(entity)
            Return New RowKey(CInt(_maxRowKey + row))
        End Function

        ''' <summary>
        ''' Returns True when value equals any of the three codes, for example 5 against 3, 5, 7;
        ''' repeated codes give the same result.
        ''' </summary>
        Private Function MatchesAnyCode(ByVal value As Long, ByVal code1 As Long, ByVal code2 As Long, ByVal code3 As Long) As Boolean
            If value = code1 Then Return True
            If value = code2 Then Return True
            If value = code3 Then Return True
            Return False
        End Function

        ''' <summary>
        ''' Writes one cell per metadata column of table into row. Two kinds of engine call are
        ''' used: GetHeaderItem returns success and fills a string, while GetSPFFHeaderItem fills a
        ''' pointer that stays zero when the item is absent and is otherwise read with
        ''' PointerToAnsiString. A missing item never stops the import; it gets
        ''' CellStatus.Unavailable plus a warning. Named columns are looked up with no null check,
        ''' except CheckSum, which is created when absent.
        ''' </summary>
        Private Sub FillMetaData(ByVal file As FileInfo, ByVal table As Table, ByVal row As Row)
            Dim ifcColumn As ColumnBase
            Dim partID As Long
            Dim checkSum As String
            Dim stringValue, originalStringValue As String

            ifcColumn = Nothing
            originalStringValue = String.Empty
            stringValue = String.Empty

            ifcColumn = table.Columns("Classes")
            ' Header item 0, sub-index 0; on failure stringValue is not used.
            If IfcEngineInterop.GetHeaderItem(_modelHandle, 0, 0, stringValue) Then
                row.Cells.Add(ifcColumn.Key, stringValue)
            Else
                row.Cells.Add(ifcColumn.Key, CellStatus.Unavailable)
                Belritro.simplebim.Developer.Core.Application.ReportWarning("Missing header value: Classes")
            End If

            ' Reset before each pointer read so that a call that leaves partID unchanged is seen
            ' as missing rather than reusing the previous item's pointer.
            partID = 0
            IfcEngine.GetSPFFHeaderItem(_modelHandle, 1, 0, IfcEngine.sdaiSTRING, partID)
            ifcColumn = table.Columns("SchemaVersion")
            If partID = 0 Then
                row.Cells.Add(ifcColumn.Key, CellStatus.Unavailable)
                Belritro.simplebim.Developer.Core.Application.ReportWarning("Missing header value: SchemaVersion")
            Else
                stringValue = IfcEngineInterop.PointerToAnsiString(partID)
                row.Cells.Add(ifcColumn.Key, stringValue)
            End If

            ifcColumn = table.Columns("FileName")
            row.Cells.Add(ifcColumn.Key, file.Name)

            partID = 0
            IfcEngine.GetSPFFHeaderItem(_modelHandle, 3, 0, IfcEngine.sdaiSTRING, partID)

            ifcColumn = table.Columns("Author")
            If partID = 0 Then
                row.Cells.Add(ifcColumn.Key, CellStatus.Unavailable)
                Belritro.simplebim.Developer.Core.Application.ReportWarning("Missing header value: Author")
            Else
                stringValue = IfcEngineInterop.PointerToAnsiString(partID)
                row.Cells.Add(ifcColumn.Key, stringValue)
            End If

            ifcColumn = table.Columns("HeaderItem4")
            If IfcEngineInterop.GetHeaderItem(_modelHandle, 4, 0, stringValue) Then
                row.Cells.Add(ifcColumn.Key, stringValue)
            Else
                row.Cells.Add(ifcColumn.Key, CellStatus.Unavailable)
                Belritro.simplebim.Developer.Core.Application.ReportWarning("Missing header value: HeaderItem4")
            End If

            ifcColumn = table.Columns("HeaderItem5")
            ' The test is negated here, but the outcome is the same as for the other GetHeaderItem
            ' columns: value on success, Unavailable otherwise.
            If Not IfcEngineInterop.GetHeaderItem(_modelHandle, 5, 0, stringValue) Then
                row.Cells.Add(ifcColumn.Key, CellStatus.Unavailable)
                Belritro.simplebim.Developer.Core.Application.ReportWarning("Missing header value: HeaderItem5")
            Else
                row.Cells.Add(ifcColumn.Key, stringValue)
            End If

            ifcColumn = table.Columns("HeaderItem6")
            If IfcEngineInterop.GetHeaderItem(_modelHandle, 6, 0, stringValue) Then
                row.Cells.Add(ifcColumn.Key, stringValue)
            Else
                row.Cells.Add(ifcColumn.Key, CellStatus.Unavailable)
                Belritro.simplebim.Developer.Core.Application.ReportWarning("Missing header value: HeaderItem6")
            End If

            ifcColumn = table.Columns("HeaderItem7")
            If Not IfcEngineInterop.GetHeaderItem(_modelHandle, 7, 0, stringValue) Then
                row.Cells.Add(ifcColumn.Key, CellStatus.Unavailable)
                Belritro.simplebim.Developer.Core.Application.ReportWarning("Missing header value: HeaderItem7")
            Else
                row.Cells.Add(ifcColumn.Key, stringValue)
            End If

            ifcColumn = table.Columns("HeaderItem8")
            If Not IfcEngineInterop.GetHeaderItem(_modelHandle, 8, 0, stringValue) Then
                row.Cells.Add(ifcColumn.Key, CellStatus.Unavailable)
                Belritro.simplebim.Developer.Core.Application.ReportWarning("Missing header value: HeaderItem8")
            Else
                row.Cells.Add(ifcColumn.Key, stringValue)
            End If

            partID = 0
            ' Same pointer pattern as items 1 and 3; the text goes through originalStringValue
            ' instead of stringValue, with no other difference.
            IfcEngine.GetSPFFHeaderItem(_modelHandle, 9, 0, IfcEngine.sdaiSTRING, partID)
            ifcColumn = table.Columns("HeaderItem9")
            If partID = 0 Then
                row.Cells.Add(ifcColumn.Key, CellStatus.Unavailable)
                Belritro.simplebim.Developer.Core.Application.ReportWarning("Missing header value: HeaderItem9")
            Else
                originalStringValue = IfcEngineInterop.PointerToAnsiString(partID)
                row.Cells.Add(ifcColumn.Key, originalStringValue)
            End If

            ifcColumn = table.Columns("UnitySize")
            ' Stores the file length as formatted text from BytesAsString, not as a number.
            row.Cells.Add(ifcColumn.Key, Belritro.Simplebim.Developer.Core.Application.UnitUtility.BytesAsString(file.Length))

            ifcColumn = table.Columns("sourcePath")
            row.Cells.Add(ifcColumn.Key, file.FullName)

            ' Reads the whole file a second time to hash it, so the file must still exist and be
            ' readable at this point.
            checkSum = ComputeFileHash(file.FullName)

            ifcColumn = table.Columns("CheckSum")
            ' If the table has no CheckSum column, one is added as a String column, with an
            ' identity taken from _model, so later rows find it by name.
            If ifcColumn Is Nothing Then
                ifcColumn = table.Columns.Add(Belritro.simplebim.Developer.Core.Libraries.DC.Identities.GetIdentity("CheckSum", _model), ColumnType.String)
            End If
            row.Cells.Add(ifcColumn.Key, checkSum)
        End Sub

        ''' <summary>
        ''' Returns the MD5 digest of the file contents as lowercase hex, two characters per byte,
        ''' so 16 bytes give a 32-character string; byte 0x0A becomes "0a". The file is opened
        ''' read-only with FileShare.Read, so other readers can keep it open, and it is read through
        ''' an 8192-byte buffer.
        ''' </summary>
        Private Function ComputeFileHash(ByVal filePath As String) As String
            Dim builder As StringBuilder
            Dim stream As FileStream
            Dim md5 As MD5CryptoServiceProvider
            Dim hashValue As String

            md5 = New MD5CryptoServiceProvider()
            stream = New FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.Read, 8192)
            md5.ComputeHash(stream)
            stream.Close()

            ' Hash holds the result of the ComputeHash call above; the return value of that call
            ' is not used.
            Dim hash As Byte() = md5.Hash
            builder = New StringBuilder()
            For Each hashByte As Byte In hash
                builder.Append(String.Format("{0:x2}", hashByte))
            Next
            hashValue = builder.ToString()
            Return hashValue
        End Function

        ''' <summary>
        ''' Adds a row numbered _maxRowKey plus lineOffset and returns it. The code is compared with
        ''' importer fields in order and the first match wins, so if two fields hold the same value
        ''' the earlier branch is taken. A match picks either the passed table or a fixed table such
        ''' as ContextTable or RelationTable, and puts a RowTypeNN label in one of several columns.
        ''' Unmatched codes get an unlabelled row in table.
        ''' </summary>
        Private Function AddRowForCode(ByVal code As Long, ByVal table As Table, ByVal actor As ActorKey, ByVal lineOffset As Long) As Row
            Dim localsystemRow As Row
            Dim currentRowNumber As Integer
            Dim noActor As ActorKey

            ' The same scheme as ReadRowKey. For example, _maxRowKey 1000 and lineOffset 7 give
            ' row 1007. CInt throws if the sum exceeds the Integer range.
            currentRowNumber = CInt(_maxRowKey + lineOffset)

            If code = _firstEntityHandle Then
                localsystemRow = table.Rows.AddUnsafe(currentRowNumber)
                localsystemRow.Cells.Add(_idColumn.Key, "RowType01")
            ElseIf code = _contextTypeA Then
                localsystemRow = ContextTable.Rows.AddUnsafe(currentRowNumber)
                localsystemRow.Cells.Add(_idColumn.Key, "RowType02")
            ElseIf code = _thirdEntityHandle Then
                localsystemRow = ContextTable.Rows.AddUnsafe(currentRowNumber)
                localsystemRow.Cells.Add(_idColumn.Key, "RowType03")
            ElseIf code = _fourthEntityHandle Then
                localsystemRow = table.Rows.AddUnsafe(currentRowNumber)
                localsystemRow.Cells.Add(_nameColumn.Key, "RowType04")
            ElseIf code = _classificationTypeCode Then
                localsystemRow = ProjectTable.Rows.AddUnsafe(currentRowNumber)
                localsystemRow.Cells.Add(_nameColumn.Key, "RowType05")
            ElseIf code = _classificationOffset Then
                localsystemRow = table.Rows.AddUnsafe(currentRowNumber)
                localsystemRow.Cells.Add(_keyColumn.Key, "RowType06")
            ElseIf code = _connectionTypeId Then
                localsystemRow = ConnectionTable.Rows.AddUnsafe(currentRowNumber)
                localsystemRow.Cells.Add(_keyColumn.Key, "RowType07")
            ElseIf code = _eighthEntityHandle Then
                localsystemRow = table.Rows.AddUnsafe(currentRowNumber)
                localsystemRow.Cells.Add(_typeColumn.Key, "RowType08")
            ElseIf code = _ninthEntityHandle Then
                localsystemRow = ReferenceTable.Rows.AddUnsafe(currentRowNumber)
                localsystemRow.Cells.Add(_typeColumn.Key, "RowType09")
            ElseIf code = _propertyRowCode Then
                localsystemRow = table.Rows.AddUnsafe(currentRowNumber)
                localsystemRow.Cells.Add(_parentColumn.Key, "RowType10")
            ElseIf code = _colorOffset Then
                localsystemRow = ValueTable.Rows.AddUnsafe(currentRowNumber)
                localsystemRow.Cells.Add(_parentColumn.Key, "RowType11")
            ElseIf code = _layerOffset Then
                localsystemRow = table.Rows.AddUnsafe(currentRowNumber)
                localsystemRow.Cells.Add(_descriptionColumn.Key, "RowType12")
            ElseIf code = _actorRowCode Then
                localsystemRow = ElementTable.Rows.AddUnsafe(currentRowNumber)
                localsystemRow.Cells.Add(_descriptionColumn.Key, "RowType13")
            ElseIf code = _fourteenthEntityHandle Then
                localsystemRow = table.Rows.AddUnsafe(currentRowNumber)
                localsystemRow.Cells.Add(_actorColumn.Key, "RowType14")
            ElseIf code = _fifteenthEntityHandle Then
                localsystemRow = GroupTable.Rows.AddUnsafe(currentRowNumber)
                localsystemRow.Cells.Add(_actorColumn.Key, "RowType15")
            ElseIf code = _sixteenthEntityHandle Then
                localsystemRow = table.Rows.AddUnsafe(currentRowNumber)
                localsystemRow.Cells.Add(_codeColumn.Key, "RowType16")
            ElseIf code = _documentOffset Then
                localsystemRow = RelationTable.Rows.AddUnsafe(currentRowNumber)
                localsystemRow.Cells.Add(_codeColumn.Key, "RowType17")
            ElseIf code = _costOffset Then
                localsystemRow = RelationTable.Rows.AddUnsafe(currentRowNumber)
                localsystemRow.Cells.Add(_codeColumn.Key, "RowType18")
            ElseIf code = _firstMaterialRowCode Then
                localsystemRow = table.Rows.AddUnsafe(currentRowNumber)
                localsystemRow.Cells.Add(_materialColumn.Key, "RowType19")
            ElseIf code = _materialTypeId Then
                localsystemRow = MaterialTable.Rows.AddUnsafe(currentRowNumber)
                localsystemRow.Cells.Add(_materialColumn.Key, "RowType20")
            Else
                localsystemRow = table.Rows.AddUnsafe(currentRowNumber)
            End If

            ' noActor is never assigned, so it holds the default ActorKey; an actor is attached
            ' only when the caller passed a non-default key.
            If actor <> noActor Then
                localsystemRow.ReferenceGeometry.AddActor(actor)
            End If

            ' When openings are skipped, lineOffset is stored as text in the _actorIdentity column
            ' of whichever table the row landed in. Because the column is looked up through
            ' localsystemRow.Table, this works for every branch above.
            If _options.GetSkipOpeningGeometry() Then
                localsystemRow.Cells.Add(localsystemRow.Table.Columns(_actorIdentity.Key).Key, CStr(lineOffset))
            End If

            Return localsystemRow
        End Function
#End Region

    End Class
End Namespace
