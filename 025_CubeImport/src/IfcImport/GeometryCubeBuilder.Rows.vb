' Builds data-cube rows for an imported model. It fills one file header row from the engine's
' header items plus the file's name, size and content hash, and it adds rows for engine instances
' to target tables. Every row key is _maxRowKey plus a number from the engine: the instance's line
' from internalGetP21Line in ImportInstance and GetRowKey, or the instance handle itself in AddRow
' and AddRowWithActor. ImportInstance reads flag, name and reference attributes and then passes
' the coordinates to FillRowValues. Shared fields such as _model, _modelHandle, _maxRowKey and the
' column fields must be set before any of these methods run.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Imports CubeImport
Imports Belritro.simplebim.Developer.Core.Libraries.DC
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex
Imports Belritro.simplebim.Developer.Core.Progress
Imports CoreApplication = Belritro.simplebim.Developer.Core.Application

Namespace IfcImport
	Partial Friend Class GeometryCubeBuilder
		Implements IWithProgressReporting

		''' <summary>
		''' Its key names the column that gets the instance handle as text when _addIdentityCell is
		''' set. The table the row lands in must already have that column, or the lookup returns
		''' Nothing and reading its Key throws.
		''' </summary>
		Private _instanceIdIdentity As IdentityBase

		Private Function GetRowKey(instance As Long) As RowKey
			Dim line As Long = 0
			line = IfcEngine.internalGetP21Line(instance)
			Return New RowKey(CInt(_maxRowKey + line))
		End Function

		''' <summary>
		''' Returns True only for equal values while _ignoreMatches is off. With _ignoreMatches set,
		''' even equal values give False.
		''' </summary>
		Private Function MatchesLine(first As Long, second As Long) As Boolean
			If first = second AndAlso Not _ignoreMatches Then
				Return True
			End If
			Return False
		End Function

		''' <summary>
		''' Each engine header item is read as an ANSI string pointer. A zero pointer means the item
		''' is absent, so the cell gets CellStatus.Unavailable and a warning is reported instead of
		''' failing the import. All columns except the hash column must already exist in
		''' headerTable.
		''' </summary>
		Private Sub FillFileHeaderRow(file As FileInfo, headerTable As Table, headerRow As Row)
			Dim pointer As Long = 0
			Dim column As ColumnBase = Nothing
			Dim value As String = String.Empty

			IfcEngine.GetSPFFHeaderItem(_modelHandle, 9, 0, sdaiSTRING, pointer)
			column = headerTable.Columns(StringResources.StringResources.GetString(48854))
			If pointer <> 0 Then
				value = ClassificationWriter.AnsiPointerToString(pointer)
				headerRow.Cells.Add(column.Key, value)
			Else
				headerRow.Cells.Add(column.Key, CellStatus.Unavailable)
				CoreApplication.ReportWarning(StringResources.StringResources.GetString(48908))
			End If

			' The pointer is reset before each read, so an address left from the previous item
			' cannot be taken as a value if the engine leaves the argument untouched.
			pointer = 0
			column = headerTable.Columns(StringResources.StringResources.GetString(48968))
			' The file name comes from FileInfo rather than the engine, so this cell is never
			' unavailable.
			headerRow.Cells.Add(column.Key, file.Name)
			IfcEngine.GetSPFFHeaderItem(_modelHandle, 0, 0, sdaiSTRING, pointer)
			column = headerTable.Columns(StringResources.StringResources.GetString(49018))
			If pointer <> 0 Then
				headerRow.Cells.Add(column.Key, ClassificationWriter.AnsiPointerToString(pointer))
			Else
				headerRow.Cells.Add(column.Key, CellStatus.Unavailable)
				CoreApplication.ReportWarning(StringResources.StringResources.GetString(49082))
			End If

			pointer = 0
			IfcEngine.GetSPFFHeaderItem(_modelHandle, 1, 0, sdaiSTRING, pointer)
			column = headerTable.Columns(StringResources.StringResources.GetString(49152))
			If pointer <> 0 Then
				headerRow.Cells.Add(column.Key, ClassificationWriter.AnsiPointerToString(pointer))
			Else
				headerRow.Cells.Add(column.Key, CellStatus.Unavailable)
				CoreApplication.ReportWarning(StringResources.StringResources.GetString(49232))
			End If

			pointer = 0
			IfcEngine.GetSPFFHeaderItem(_modelHandle, 3, 0, sdaiSTRING, pointer)
			column = headerTable.Columns(StringResources.StringResources.GetString(49320))
			If pointer <> 0 Then
				' DateTime.Parse uses the current culture, and text it cannot read throws
				' FormatException, which ends the filling of the row. The value is stored as the
				' short date, a resource separator and the short time.
				Dim timeStamp As DateTime = DateTime.Parse(ClassificationWriter.AnsiPointerToString(pointer))
				headerRow.Cells.Add(column.Key, timeStamp.ToShortDateString() & StringResources.StringResources.GetString(49380) & timeStamp.ToShortTimeString())
			Else
				headerRow.Cells.Add(column.Key, CellStatus.Unavailable)
				CoreApplication.ReportWarning(StringResources.StringResources.GetString(49392))
			End If

			pointer = 0
			IfcEngine.GetSPFFHeaderItem(_modelHandle, 4, 0, sdaiSTRING, pointer)
			column = headerTable.Columns(StringResources.StringResources.GetString(49458))
			If pointer <> 0 Then
				headerRow.Cells.Add(column.Key, ClassificationWriter.AnsiPointerToString(pointer))
			Else
				headerRow.Cells.Add(column.Key, CellStatus.Unavailable)
				CoreApplication.ReportWarning(StringResources.StringResources.GetString(49512))
			End If

			pointer = 0
			IfcEngine.GetSPFFHeaderItem(_modelHandle, 5, 0, sdaiSTRING, pointer)
			column = headerTable.Columns(StringResources.StringResources.GetString(49572))
			If pointer <> 0 Then
				headerRow.Cells.Add(column.Key, ClassificationWriter.AnsiPointerToString(pointer))
			Else
				headerRow.Cells.Add(column.Key, CellStatus.Unavailable)
				CoreApplication.ReportWarning(StringResources.StringResources.GetString(49638))
			End If

			pointer = 0
			IfcEngine.GetSPFFHeaderItem(_modelHandle, 6, 0, sdaiSTRING, pointer)
			column = headerTable.Columns(StringResources.StringResources.GetString(49710))
			If pointer <> 0 Then
				headerRow.Cells.Add(column.Key, ClassificationWriter.AnsiPointerToString(pointer))
			Else
				headerRow.Cells.Add(column.Key, CellStatus.Unavailable)
				CoreApplication.ReportWarning(StringResources.StringResources.GetString(49790))
			End If

			pointer = 0
			IfcEngine.GetSPFFHeaderItem(_modelHandle, 7, 0, sdaiSTRING, pointer)
			column = headerTable.Columns(StringResources.StringResources.GetString(49878))
			If pointer <> 0 Then
				headerRow.Cells.Add(column.Key, ClassificationWriter.AnsiPointerToString(pointer))
			Else
				headerRow.Cells.Add(column.Key, CellStatus.Unavailable)
				CoreApplication.ReportWarning(StringResources.StringResources.GetString(49954))
			End If

			pointer = 0
			IfcEngine.GetSPFFHeaderItem(_modelHandle, 8, 0, sdaiSTRING, pointer)
			column = headerTable.Columns(StringResources.StringResources.GetString(50038))
			If pointer <> 0 Then
				headerRow.Cells.Add(column.Key, ClassificationWriter.AnsiPointerToString(pointer))
			Else
				headerRow.Cells.Add(column.Key, CellStatus.Unavailable)
				CoreApplication.ReportWarning(StringResources.StringResources.GetString(50106))
			End If

			pointer = 0
			column = headerTable.Columns(StringResources.StringResources.GetString(50180))
			' The size comes from FileInfo.Length and is formatted by UnitUtility, with no engine
			' call.
			headerRow.Cells.Add(column.Key, CoreApplication.UnitUtility.FormatFileSize(file.Length))

			' The whole file is read again from disk to hash it, independent of the engine's
			' loaded model.
			Dim hash As String = ComputeFileHash(file.FullName)
			column = headerTable.Columns(StringResources.StringResources.GetString(50206))
			' The hash column is created on demand as a string column, using an identity resolved
			' against _model, so the hash always has somewhere to go.
			If column Is Nothing Then
				column = headerTable.Columns.Add(CType(Identities.GetIdentity(StringResources.StringResources.GetString(50222), _model), IdentityBase), ColumnType.String)
			End If
			headerRow.Cells.Add(column.Key, hash)
		End Sub

		''' <summary>
		''' Returns the MD5 digest of the file contents as text, with each byte formatted through a
		''' resource format string and appended in order. The file is opened read-only with
		''' FileShare.Read and an 8192-byte buffer.
		''' </summary>
		Private Function ComputeFileHash(filePath As String) As String
			Dim hasher As New MD5CryptoServiceProvider()
			Dim stream As New FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.Read, 8192)
			hasher.ComputeHash(stream)
			stream.Close()
			' ComputeHash leaves its result in hasher.Hash, so the digest can be read after the
			' stream is closed.
			Dim hashBytes As Byte() = hasher.Hash
			Dim builder As New StringBuilder()
			For Each hashByte As Byte In hashBytes
				builder.Append(String.Format(StringResources.StringResources.GetString(50238), hashByte))
			Next
			Return builder.ToString()
		End Function

		''' <summary>
		''' The key uses the instance handle, not its line as GetRowKey does. The secondType row
		''' goes to a fixed model table whatever targetTable is, the firstType row stays in
		''' targetTable, and both get a marker in the key column. Any other type goes to targetTable
		''' without a marker. Because secondType is tested first, it wins if both types are equal.
		''' </summary>
		Private Function AddRow(targetTable As Table, instance As Long, entityType As Long, firstType As Long, secondType As Long) As Row
			Dim newRow As Row = Nothing
			Dim key As Integer = CInt(_maxRowKey + instance)
			If entityType = secondType Then
				newRow = _model.Tables(StringResources.StringResources.GetString(50254)).Rows.AddUnsafe(key)
				newRow.Cells.Add(_keyColumn.Key, StringResources.StringResources.GetString(50286))
			ElseIf entityType = firstType Then
				newRow = targetTable.Rows.AddUnsafe(key)
				newRow.Cells.Add(_keyColumn.Key, StringResources.StringResources.GetString(50328))
			Else
				newRow = targetTable.Rows.AddUnsafe(key)
			End If
			' The identity column is looked up in newRow.Table, which can be the fixed table
			' rather than targetTable.
			If _addIdentityCell Then
				newRow.Cells.Add(newRow.Table.Columns(_instanceIdIdentity.Key).Key, CStr(instance))
			End If
			Return newRow
		End Function

		''' <summary>
		''' Routes and marks rows exactly like AddRow, but first registers actor on each new row's
		''' ReferenceGeometry.
		''' </summary>
		Private Function AddRowWithActor(targetTable As Table, actor As ActorKey, instance As Long, entityType As Long, firstType As Long, secondType As Long) As Row
			Dim newRow As Row = Nothing
			Dim key As Integer = CInt(_maxRowKey + instance)
			If entityType = secondType Then
				newRow = _model.Tables(StringResources.StringResources.GetString(50346)).Rows.AddUnsafe(key)
				newRow.ReferenceGeometry.AddActor(actor)
				newRow.Cells.Add(_keyColumn.Key, StringResources.StringResources.GetString(50378))
			ElseIf entityType = firstType Then
				newRow = targetTable.Rows.AddUnsafe(key)
				newRow.ReferenceGeometry.AddActor(actor)
				newRow.Cells.Add(_keyColumn.Key, StringResources.StringResources.GetString(50420))
			Else
				newRow = targetTable.Rows.AddUnsafe(key)
				newRow.ReferenceGeometry.AddActor(actor)
			End If
			If _addIdentityCell Then
				newRow.Cells.Add(newRow.Table.Columns(_instanceIdIdentity.Key).Key, CStr(instance))
			End If
			Return newRow
		End Function

		''' <summary>
		''' Adds one row keyed by the instance's line and then fills the optional cells. Attributes
		''' are looked up by column name, so each column name must equal the engine's attribute
		''' name. An attribute the engine lacks leaves its cell unset.
		''' </summary>
		Private Sub ImportInstance(instance As Long, targetTable As Table)
			Dim instanceRow As Row = Nothing
			Dim flagPointer As Long = 0
			Dim referencedInstance As Long = 0
			Dim referencedType As Long = 0

			Dim line As Long = IfcEngine.internalGetP21Line(instance)
			Dim key As Integer = CInt(_maxRowKey + line)
			instanceRow = targetTable.Rows.AddUnsafe(key)

			' Only the two resource strings map to False and True. Any other flag text leaves the
			' cell empty.
			If IfcEngine.sdaiGetAttrBN(instance, _booleanColumn.Name, sdaiUNICODE, flagPointer) <> 0 Then
				Dim flagText As String = ClassificationWriter.UnicodePointerToString(flagPointer)
				If flagText = StringResources.StringResources.GetString(50438) Then
					instanceRow.Cells.Add(_booleanColumn.Key, False)
				ElseIf flagText = StringResources.StringResources.GetString(50448) Then
					instanceRow.Cells.Add(_booleanColumn.Key, True)
				End If
			End If

			' Dots are trimmed from both ends only, so ".A.B." becomes "A.B".
			Dim separator As Char = "."c
			Dim namePointer As Long = 0
			If IfcEngine.sdaiGetAttrBN(instance, _nameColumn.Name, sdaiUNICODE, namePointer) <> 0 Then
				Dim name As String = ClassificationWriter.UnicodePointerToString(namePointer)
				If name IsNot Nothing Then
					name = name.TrimEnd(separator)
					name = name.TrimStart(separator)
					instanceRow.Cells.Add(_nameColumn.Key, name)
				End If
			End If

			referencedInstance = 0
			' The call's return value is ignored. Because of the reset just above,
			' referencedInstance stays 0 when there is no reference.
			IfcEngine.sdaiGetAttrBN(instance, _referenceColumn.Name, IfcEngine.sdaiINSTANCE, referencedInstance)
			If referencedInstance <> 0 Then
				referencedType = 0
				referencedType = IfcEngine.sdaiGetInstanceType(referencedInstance)
				' A reference is stored only when ContainsInstance is false for the referenced
				' type and a table is registered for that type. Otherwise it is skipped silently.
				' The row key comes from GetRowKey, so it matches the row ImportInstance makes for
				' the referenced instance.
				If Not ContainsInstance(referencedType) Then
					Dim referencedTable As Table = Nothing
					If _tablesByEntityId.TryGetValue(referencedType, referencedTable) Then
						instanceRow.Cells.Add(_referenceColumn.Key, New ReferenceValue(referencedTable.Key, GetRowKey(referencedInstance)))
					End If
				End If
			End If

			' Attribute names come from resources. Each call pairs one coordinate column with one
			' reference column for FillRowValues to fill.
			FillRowValues(instance, StringResources.StringResources.GetString(50458), instanceRow, _coordinateXColumn, _firstReferenceColumn)
			FillRowValues(instance, StringResources.StringResources.GetString(50472), instanceRow, _coordinateYColumn, _secondReferenceColumn)
		End Sub
	End Class
End Namespace
