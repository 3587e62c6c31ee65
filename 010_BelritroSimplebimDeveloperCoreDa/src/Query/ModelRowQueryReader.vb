Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace Query
    ''' <summary>
    ''' Written for part 010: reads a rule-based group's rule as the queries and their items write it
    ''' (AppendToStreamAsSubSection: a section byte, the Int64 body length, then the fields), for the
    ''' model's row-group reader. Keys are translated as the model reader translates them, groups through
    ''' the map of the groups read. Two item kinds share tag 35 (actors: read as ActorQueryItem) and two
    ''' tag 39 (numbers: a MeasureValueQueryItem when a column of the identities holds measures, its unit
    ''' is not written; else a DoubleValueQueryItem). An item of an unknown tag is passed over.
    ''' </summary>
    Friend Module ModelRowQueryReader

        ''' <summary>
        ''' Reads one query, recursing for branches, and passes merge and groups unchanged to every
        ''' nested query and item so keys are translated the same way at every depth.
        ''' </summary>
        Friend Function ReadQuery(reader As StreamSectionReader, model As Model, merge As Boolean, groups As Dictionary(Of Integer, RowGroupBase)) As ModelRowQueryBase
            Dim tag As Byte = reader.ReadByte()
            reader.Validate("RowQuery")
            ' Tag 59 marks a branch: a logic byte, then a count of nested queries, each read by
            ' this same function; any other tag is read as a plain query.
            If tag = 59 Then
                Dim branch As New ModelRowQueryBranch(CType(reader.ReadByte(), QueryBranchLogic), model)
                ' The count is read once as the loop bound, so a count of 0 or less gives an empty
                ' branch.
                For i As Integer = 1 To reader.ReadInt32()
                    Dim query As ModelRowQuery = TryCast(ReadQuery(reader, model, merge, groups), ModelRowQuery)
                    ' A nested result that is not a ModelRowQuery is not added, so a branch may
                    ' hold fewer queries than its written count.
                    If query IsNot Nothing Then branch.AddQueryItem(query)
                Next
                Return branch
            End If
            Dim result As New ModelRowQuery(model)
            For i As Integer = 1 To reader.ReadInt32()
                ' ReadItem returns Nothing for unknown tags and some unresolved keys; those items
                ' are skipped, and a query left with no row or table item reports IsValid as
                ' False.
                Dim item As QueryItemBase = ReadItem(reader, model, merge, groups)
                If item IsNot Nothing Then result.AddQueryItem(item)
            Next
            Return result
        End Function

        Private Function ReadItem(reader As StreamSectionReader, model As Model, merge As Boolean, groups As Dictionary(Of Integer, RowGroupBase)) As QueryItemBase
            Dim cube As Cube = model.Cube
            Dim tag As Byte = reader.ReadByte()
            ' The body length is read before any field so the end of the section can be known
            ' before the tag's case consumes anything.
            Dim length As Long = reader.ReadInt64()
            ' If the body starts at position 100 with length 12, bodyEnd is 112, and reading
            ' resumes there whether the case read all 12 bytes, fewer or none.
            Dim bodyEnd As Long = reader.CurrentReadPosition + length
            Dim item As QueryItemBase = Nothing
            Select Case tag
                Case 35
                    Dim keyValue As Integer = reader.ReadInt32()
                    ' When merging, the stored key is translated through the cube first; otherwise
                    ' it is used as written.
                    item = New ActorQueryItem(New ActorKey(If(merge, cube.TranslateGeometry3DKey(keyValue), keyValue)))
                Case 36
                    item = New BooleanValueQueryItem(ReadIdentities(reader, cube), CType(reader.ReadByte(), LogicalOperator), reader.ReadBoolean())
                Case 37
                    item = New LogicalValueQueryItem(ReadIdentities(reader, cube), CType(reader.ReadByte(), LogicalOperator), CType(reader.ReadByte(), LogicalType))
                Case 38
                    item = New IntegerValueQueryItem(ReadIdentities(reader, cube), CType(reader.ReadByte(), NumericOperator), reader.ReadInt32())
                Case 39
                    Dim identities As List(Of IdentityBase) = ReadIdentities(reader, cube)
                    Dim [operator] As NumericOperator = CType(reader.ReadByte(), NumericOperator)
                    Dim value As Double = reader.ReadDouble()
                    Dim decimals As Integer? = reader.ReadInt32()
                    ' A written -1 means no decimals were set; it becomes Nothing instead of a
                    ' count.
                    If decimals = -1 Then decimals = Nothing
                    Dim tolerance As Double = reader.ReadDouble()
                    ' If any identity is used in at least one MeasureValue column of this model,
                    ' the item becomes a measure item, with Nothing passed for the unit because
                    ' the stream has none.
                    If identities.Any(Function(identity) model.Identities.GetUsedInColumns(identity).Any(Function(column) column.ColumnType = ColumnType.MeasureValue)) Then
                        item = New MeasureValueQueryItem(identities, [operator], value, decimals, tolerance, Nothing)
                    Else
                        item = New DoubleValueQueryItem(identities, [operator], value, decimals, tolerance)
                    End If
                Case 41
                    Dim identities As List(Of IdentityBase) = ReadIdentities(reader, cube)
                    Dim [operator] As StringOperator = CType(reader.ReadByte(), StringOperator)
                    Dim values As New List(Of String)
                    For i As Integer = 1 To reader.ReadInt32()
                        values.Add(reader.ReadString())
                    Next
                    ' The case flag follows the values in the stream, so it is read only after the
                    ' loop has consumed every string.
                    item = New StringValueQueryItem(identities, [operator], reader.ReadBoolean(), values)
                Case 42
                    Dim table As Table = Nothing
                    ' A key that maps to no table in the model leaves item as Nothing, so the item
                    ' is skipped.
                    If model.Tables.TryGetTable(cube.MapTableKey(reader.ReadInt32()), table) Then item = New TableInstanceQueryItem(table)
                Case 44
                    item = New TableClassificationQueryItem(cube.Classifications.Item(cube.TranslateClassificationKey(reader.ReadInt32())))
                Case 53
                    Dim identities As List(Of IdentityBase) = ReadIdentities(reader, cube)
                    Dim [operator] As DateOperator = CType(reader.ReadByte(), DateOperator)
                    ' A flag selects the stored form: a single Int32, or an Int64 tick count
                    ' turned into a DateTime.
                    If reader.ReadBoolean() Then
                        item = New DateValueQueryItem(identities, [operator], reader.ReadInt32())
                    Else
                        item = New DateValueQueryItem(identities, [operator], New DateTime(reader.ReadInt64()))
                    End If
                Case 55
                    Dim identities As List(Of IdentityBase) = ReadIdentities(reader, cube)
                    Dim [operator] As TimeOfDayOperator = CType(reader.ReadByte(), TimeOfDayOperator)
                    Dim time As New DateTime(reader.ReadInt64())
                    ' The tick count is split into its parts; zero milliseconds become Nothing,
                    ' any other value a three-digit string, so 7 ms gives "007". The trailing
                    ' string is read last because arguments are evaluated left to right.
                    item = New TimeOfDayValueQueryItem(identities, [operator], New TimeOfDay(time.Hour, time.Minute, time.Second, If(time.Millisecond = 0, Nothing, time.Millisecond.ToString("000")), reader.ReadString()))
                Case 56
                    Dim items As New List(Of RowGroupBase)
                    For i As Integer = 1 To reader.ReadInt32()
                        Dim group As RowGroupBase = Nothing
                        ' Group keys missing from the map are skipped, so the groups must be read
                        ' before the queries that refer to them.
                        If groups.TryGetValue(reader.ReadInt32(), group) Then items.Add(group)
                    Next
                    item = New GroupQueryItem(items)
                Case 57
                    Dim rows As New List(Of Row)
                    For i As Integer = 1 To reader.ReadInt32()
                        ' Each row reference takes two Int32 values; a reference the model does
                        ' not resolve is dropped.
                        Dim row As Row = model.ReadRowReference(reader.ReadInt32(), reader.ReadInt32(), merge)
                        If row IsNot Nothing Then rows.Add(row)
                    Next
                    item = New ResolvedRowQueryItem(rows)
                Case 62
                    item = New ExpressionQueryItem(reader.ReadString())
                Case 76
                    Dim identities As List(Of IdentityBase) = ReadIdentities(reader, cube)
                    Dim [operator] As DateTimeOperator = CType(reader.ReadByte(), DateTimeOperator)
                    ' With the flag set, three Int32 values and a Double follow; otherwise an
                    ' Int32 decides whether a tick count follows, and when it is zero or less item
                    ' stays Nothing.
                    If reader.ReadBoolean() Then
                        item = New DateTimeValueQueryItem(identities, [operator], reader.ReadInt32(), reader.ReadInt32(), reader.ReadInt32(), reader.ReadDouble())
                    ElseIf reader.ReadInt32() > 0 Then
                        item = New DateTimeValueQueryItem(identities, [operator], New DateTime(reader.ReadInt64()))
                    End If
                Case 77
                    item = New TableIdentityQueryItem(ReadIdentities(reader, cube))
            End Select
            ' Seeking to bodyEnd passes over unknown tags and any bytes a case did not read,
            ' keeping the next item aligned.
            reader.SetCurrentReadPosition(bodyEnd)
            Return item
        End Function

        ''' <summary>The column identities ValueQueryItem.AppendColumnIdentitiesToStream wrote (count, key values).</summary>
        Private Function ReadIdentities(reader As StreamSectionReader, cube As Cube) As List(Of IdentityBase)
            ' The stream holds a count, then one key per identity, each translated by the cube and
            ' looked up in its identities.
            Dim identities As New List(Of IdentityBase)
            For i As Integer = 1 To reader.ReadInt32()
                identities.Add(cube.Identities.Item(cube.TranslateIdentityKey(reader.ReadInt32())))
            Next
            Return identities
        End Function

    End Module
End Namespace
