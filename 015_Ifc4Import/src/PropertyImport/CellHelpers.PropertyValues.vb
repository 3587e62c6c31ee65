' Turns raw property records of a model instance into typed cells of a data-cube row.
' ProcessEntityRecords walks an instance's relation aggregate, hands matching relations to
' ImportPropertyValue, and calls itself on selected type relations. The other helpers each do one
' step: ConvertRawValue reads a raw value by its value-type code, GetPropertyIdentity and
' GetOrAddColumn resolve identities and columns, and WriteCellValue stores a value. Identities and
' columns are cached in the context, and string indexes in a caller-owned dictionary, so repeated
' properties reuse what was created first.
Option Strict On
Option Explicit On

Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Core.Units
Imports ArrayInterop
Imports ImportCaches
Imports ImportContexts
Imports ImportKeys
Imports Interop
Imports ResourceStrings

Namespace PropertyImport
Partial Friend Class CellHelpers

    ''' <summary>
    ''' Writes one converted value into a row cell. The aggregation picks scalar (Observation) or
    ''' list (Integral) handling, and any other aggregation writes nothing. Type mismatches are
    ''' reported as warnings and the cell is left unset rather than throwing.
    ''' </summary>
    Private Shared Sub WriteCellValue(ByVal dataRow As Row, ByVal columnName As String, ByVal stringIndexes As Dictionary(Of String, Integer), ByVal valueType As Columns.ColumnType, ByVal aggregation As AggregationType, ByVal column As ColumnBase, ByVal sheetName As String, ByVal value As Object)
        If aggregation = AggregationType.Observation Then
            ' Measure columns take Double, Integer or MeasureValue input and wrap it in a
            ' MeasureValue, so the unit stays on the column. Any other input type is reported and
            ' skipped.
            If column.ColumnType = Columns.ColumnType.MeasureValue Then
                Dim measureValue As CellValues.MeasureValue = Nothing
                If valueType = Columns.ColumnType.MeasureValue Then measureValue = New CellValues.MeasureValue(CDbl(value)) Else If valueType = Columns.ColumnType.[Double] Then measureValue = New CellValues.MeasureValue(CDbl(value)) Else If valueType = Columns.ColumnType.Integer Then measureValue = New CellValues.MeasureValue(CInt(value))
                If measureValue Is Nothing Then
                    Application.ReportWarning(String.Format("Unsupported IFC format {0} for column '{1}' in sheet '{2}' in table '{3}'.", valueType, columnName, sheetName, dataRow.Table.Name))
                    Return
                End If
                Call dataRow.SetCellValue(column, measureValue)
            Else
                ' Outside measure columns, the incoming type must equal the column's type exactly,
                ' because there is no conversion between types here.
                If column.ColumnType <> valueType Then
                    Application.ReportWarning(String.Format("Canot assign value of type {0} to column of type {1} in column '{2} ' in sheet '{3}' in table '{4}'.", valueType.ToString(), column.ColumnType, columnName, sheetName, dataRow.Table.Name))
                    Return
                End If
                If valueType = Columns.ColumnType.String Then
                    Dim stringText = CStr(value)
                    Dim stringIndex = 0
                    ' stringIndexes caches the index of each distinct text. For example, the first
                    ' "Steel" creates a StringValue cell and records its index, and later rows
                    ' with "Steel" write that integer index instead of adding the text again. The
                    ' dictionary must stay tied to the same table's string storage for those
                    ' indexes to stay valid.
                    If stringIndexes.TryGetValue(stringText, stringIndex) Then
                        dataRow.SetCellValue(column, stringIndex)
                    Else
                        Dim newCell As Cell = dataRow.SetCellValue(column, stringText)
                        stringIndexes.Add(stringText, CType(newCell.Value, CellValues.StringValue).Index)
                    End If
                ElseIf valueType = Columns.ColumnType.[Double] Then
                    dataRow.SetCellValue(column, CDbl(value))
                ElseIf valueType = Columns.ColumnType.Integer Then
                    ' Raw integers arrive as Long and columns hold Int32. For example, 3000000000
                    ' is above Integer.MaxValue (2147483647), so it is reported and no cell is
                    ' written.
                    If CLng(value) <= Integer.MaxValue AndAlso CLng(value) >= Integer.MinValue Then
                        dataRow.SetCellValue(column, Convert.ToInt32(value))
                    Else
                        Application.ReportWarning(String.Format("Canot assign value {0} of type Integer<64> to column in column '{1} ' in sheet '{2}' in table '{3}'.", value.ToString(), columnName, sheetName, dataRow.Table.Name))
                    End If
                ElseIf valueType = Columns.ColumnType.Logical Then
                    dataRow.SetCellValue(column, CBool(value))
                ElseIf valueType = Columns.ColumnType.Enumeration Then
                    ' Enumeration columns here hold LogicalType values, matching what
                    ' ConvertRawValue produces for logical inputs.
                    dataRow.SetCellValue(column, CType(value, LogicalType))
                ElseIf valueType = Columns.ColumnType.Date Then
                    ' Date text that fails to parse (IsValid false) is skipped silently, with no
                    ' warning.
                    If TypeOf (value) Is String Then
                        Dim dateText = CStr(value)
                        Dim dateValue = New CellValues.DateValue(dateText)
                        If dateValue.IsValid Then
                            dataRow.SetCellValue(column, dateValue)
                        End If
                    End If
                ElseIf valueType = Columns.ColumnType.DateTime Then
                    ' A Long is read as seconds since 1970-01-01 00:00. For example, 86400 becomes
                    ' 1970-01-02 00:00.
                    If TypeOf (value) Is Long Then
                        Dim seconds = CLng(value)
                        Dim utcTime = (New DateTime(1970, 1, 1, 0, 0, 0)).AddSeconds(seconds)
                        Dim dateTimeValue = New CellValues.DateTimeValue(utcTime)

                        ' The cell is written with a "UTC" label, and the column identity's
                        ' metadata records the same format, so readers of the column know how to
                        ' read its values.
                        Call AddLabeledCell(dataRow, column, dateTimeValue, "UTC")
                        Dim flatIdentity = Identities.GetFlatIdentity(column)
                        If flatIdentity IsNot Nothing Then
                            flatIdentity.Metadata.SetItem(":DateTimeFormat", "UTC")
                        End If
                    ElseIf TypeOf (value) Is String Then
                        ' DateTime text is parsed by DateTimeValue itself, and invalid text leaves
                        ' the cell empty with no warning.
                        Dim dateTimeValue = New CellValues.DateTimeValue(CStr(value))
                        If dateTimeValue.IsValid Then
                            dataRow.SetCellValue(column, dateTimeValue)
                        End If
                    End If
                ElseIf valueType = Columns.ColumnType.TimeOfDay Then
                    If TypeOf (value) Is String Then
                        Dim timeValue = New CellValues.TimeOfDayValue(CStr(value))
                        If timeValue.IsValid Then
                            dataRow.SetCellValue(column, timeValue)
                        End If
                    End If
                End If
            End If
        ElseIf aggregation = AggregationType.Integral Then
            If column.ColumnType = Columns.ColumnType.MeasureValue Then
                dataRow.SetCellValue(column, CType(value, CellValues.MeasureValueList))
            Else
                If column.ColumnType <> valueType Then
                    Application.ReportWarning(String.Format("Canot assign value of type {0} to column of type {1} in column '{2} ' in sheet '{3}' in table '{4}'.", valueType.ToString(), column.ColumnType, columnName, sheetName, dataRow.Table.Name))
                    Return
                End If
                ' Only these five types have list forms. Date, DateTime and TimeOfDay values pass
                ' the type check but write nothing.
                Select Case valueType
                    Case Columns.ColumnType.String : dataRow.SetCellValue(column, CType(value, CellValues.StringValueList))
                    Case Columns.ColumnType.[Double] : dataRow.SetCellValue(column, CType(value, CellValues.DoubleValueList))
                    Case Columns.ColumnType.Integer : dataRow.SetCellValue(column, CType(value, CellValues.IntegerValueList))
                    Case Columns.ColumnType.Logical : dataRow.SetCellValue(column, CType(value, CellValues.BooleanValueList))
                    Case Columns.ColumnType.Enumeration : dataRow.SetCellValue(column, CType(value, CellValues.LogicalValueList))
                End Select
            End If
        End If
        Return
    End Sub

    ''' <summary>
    ''' Finds the column for an identity in a table, or creates it. A two-level cache (table key,
    ''' then identity key) in the context avoids repeated table lookups. Whatever this first
    ''' resolves for an identity, including Nothing, is stored in the cache and returned on every
    ''' later call for that pair.
    ''' </summary>
    Private Shared Function GetOrAddColumn(ByVal targetTable As Table, ByVal valueType As Columns.ColumnType, ByVal aggregation As AggregationType, ByVal unit As UnitType, ByVal addClassification As Boolean, ByVal identity As IdentityBase, ByVal context As ClassificationKind) As ColumnBase

        Dim column As ColumnBase = Nothing

        Dim tableColumns As Dictionary(Of Integer, ColumnBase) = Nothing

        If context.ColumnCache().TryGetValue(targetTable.KeyValue, tableColumns) = False Then
            tableColumns = New Dictionary(Of Integer, ColumnBase)
            context.ColumnCache().Add(targetTable.KeyValue, tableColumns)
        End If

        If tableColumns.TryGetValue(identity.KeyValue, column) = False Then

            ' A new column is created only when the table has none, the value type is known and
            ' the aggregation is defined. Otherwise column stays as found, or Nothing.
            If targetTable.TryGetColumn(identity.Key, column) = False AndAlso valueType <> Columns.ColumnType.Unknown AndAlso aggregation <> AggregationType.Undefined Then

                ' Measure columns are defined by unit rather than by value type, so they use the
                ' unit overload of Add.
                If valueType = Columns.ColumnType.MeasureValue Then
                    column = targetTable.Columns.Add(identity, unit, aggregation)
                Else
                    column = targetTable.Columns.Add(identity, valueType, aggregation)
                End If

                ' The default classification is added only to newly created columns. Columns that
                ' already existed keep their own classifications.
                If addClassification = True Then
                    column.Classifications.Add(DefaultClassification)
                End If
            End If

            tableColumns.Add(identity.KeyValue, column)

        End If

        Return column

    End Function

    ''' <summary>
    ''' Returns the identity for one property of a set. Type-level properties use a prefixed
    ''' attribute name, and identities are cached per (isType, setName, propertyName,
    ''' valueTypeName). unitName is not part of that key, so a later call that differs only in unit
    ''' gets the identity built for the first call.
    ''' </summary>
    Private Shared Function GetPropertyIdentity(ByVal instance As Long, ByVal targetTable As Table, ByVal setName As String, ByVal isType As Boolean, ByVal isDuplicate As Boolean, ByVal propertyName As String, ByVal valueTypeName As String, ByVal unitName As String, ByVal context As ClassificationKind) As IdentityBase

        Dim identity As IdentityBase = Nothing

        Dim attributeName As String
        If isType Then
            attributeName = String.Format("IsPartOfnmdfX9XZ47fUIxD3AJFE{0}", propertyName)
        Else
            attributeName = propertyName
        End If

        ' Duplicate properties get a separate foreign-attribute identity built from set and
        ' attribute names, plus a warning naming the instance id. This identity is not cached, so
        ' it is rebuilt on each duplicate.
        If isDuplicate = True Then
            identity = Identities.GetFlatForeignAttributeIdentity(setName & attributeName, attributeName, String.Format("IsPartOfnmdfX9XZ47fUIxD3AJFE{0}", propertyName, setName), targetTable.Cube)
            Dim instanceId As Long = ListAccessor.GetInstanceId(instance)
            Application.ReportWarning(String.Format("Omitting identity {0}:{1}:{2}:{3} because of multiple occurance of identity.", valueTypeName, propertyName, setName, instanceId))
            Return identity
        End If

        Dim key As New IdentityKey(isType, setName, propertyName, valueTypeName)

        If context.IdentityCache().TryGetValue(key, identity) Then
            Return identity
        End If

        ' Type and occurrence properties use different identity factories, so the same set and
        ' property name yield distinct identities for each.
        If isType = True Then
            identity = Identities.GetFlatPropertySingleValueIdentityForType(targetTable.Name, setName, propertyName, valueTypeName, unitName, targetTable.Cube)
        Else
            identity = Identities.GetFlatPropertySingleValueIdentity(targetTable.Name, setName, propertyName, valueTypeName, unitName, targetTable.Cube)
        End If
        context.IdentityCache().Add(key, identity)

        Return identity

    End Function

    ''' <summary>
    ''' Converts the raw value of an instance into a .NET value, chosen by its value-type code, and
    ''' writes it to the ByRef value. Codes not handled here, code 6, empty text and whitespace-only
    ''' text all leave the caller's value unchanged, so callers must check it afterwards.
    ''' </summary>
    Private Shared Sub ConvertRawValue(ByVal instance As Long, ByVal decode As Boolean, ByRef value As Object)

        Dim longValue As Long = 0L

        Dim doubleValue As Double = 0

        Dim text As String = Nothing
        Dim valueType As Long = ListAccessor.GetValueType(instance)

        Select Case valueType

            ' The long read here becomes a Boolean that is True only when it equals 1. Any other
            ' number, 0 included, gives False.
            Case 4
                Call ListAccessor.GetLongValue(instance, 7L, longValue)
                If longValue = 1L Then
                    value = True
                Else
                    value = False
                End If

            ' For defined types, the underlying entity name decides the result. IfcLogical text
            ' maps to LogicalType, the second named type maps to Boolean, and anything else is
            ' read as text.
            Case 5
                Dim separator As Char = "."c
                Dim typeName As String = ArrayMarshal.GetEntityName(ListAccessor.GetDefinedType(instance, 0))
                If typeName.Equals("IfcLogical", StringComparison.OrdinalIgnoreCase) Then
                    Call ListAccessor.GetLongValue(instance, 11L, longValue)
                    text = ArrayMarshal.ReadString(longValue)
                    If text = StringTable.GetString(10902) OrElse text = StringTable.GetString(10908) Then
                        value = LogicalType.True
                    ElseIf text = StringTable.GetString(10918) OrElse text = StringTable.GetString(10924) Then
                        value = LogicalType.False
                    ElseIf text = StringTable.GetString(10934) OrElse text = StringTable.GetString(10940) Then
                        value = LogicalType.Unknown
                    Else
                        ' Text that matches none of the known entries is treated as Unknown, the
                        ' same as the explicit Unknown texts.
                        value = LogicalType.Unknown
                    End If
                ElseIf typeName.Equals(StringTable.GetString(10950), StringComparison.OrdinalIgnoreCase) Then
                    Call ListAccessor.GetLongValue(instance, 11L, longValue)
                    text = ArrayMarshal.ReadString(longValue)
                    If text = StringTable.GetString(10902) OrElse text = StringTable.GetString(10908) Then
                        value = True
                    Else
                        value = False
                    End If
                Else
                    Call ListAccessor.GetLongValue(instance, 5L, longValue)
                    text = ArrayMarshal.ReadString(longValue)
                    If String.IsNullOrEmpty(text) = False Then

                        ' Separator dots are trimmed from both ends. For example ".ABC." becomes
                        ' "ABC", and dots inside the text are kept.
                        text = text.TrimEnd(separator)

                        text = text.TrimStart(separator)
                        value = text
                    End If
                End If

            Case 6
                Return

            Case 7
                Call ListAccessor.GetLongValue(instance, 7L, longValue)
                value = longValue

            Case 8
                Call ListAccessor.GetLongValue(instance, 11L, longValue)
                text = ArrayMarshal.ReadString(longValue)
                ' Same mapping as the IfcLogical branch above: each LogicalType accepts two texts,
                ' and any unmatched text falls back to Unknown.
                If text = StringTable.GetString(10902) OrElse text = StringTable.GetString(10908) Then
                    value = LogicalType.True
                ElseIf text = StringTable.GetString(10918) OrElse text = StringTable.GetString(10924) Then
                    value = LogicalType.False
                ElseIf text = StringTable.GetString(10934) Then
                    value = LogicalType.Unknown
                ElseIf text = StringTable.GetString(10940) Then
                    value = LogicalType.Unknown
                Else
                    value = LogicalType.Unknown
                End If

            Case 9
                Call ListAccessor.GetDoubleValue(instance, 9L, doubleValue)
                value = doubleValue

            Case 10
                ' The decode flag is passed on to the marshaller. The result is trimmed, and blank
                ' text leaves value untouched.
                text = ArrayMarshal.GetStringValue(instance, decode)
                If String.IsNullOrWhiteSpace(text) = False Then
                    value = text.Trim()
                End If

            Case 11
                text = ArrayMarshal.GetTextValue(instance, decode)
                If String.IsNullOrWhiteSpace(text) = False Then
                    value = text.Trim()
                End If

        End Select
    End Sub

    ''' <summary>
    ''' Walks the relation aggregate of an instance. Matching relations are passed to
    ''' ImportPropertyValue with the same row, settings and shared caches, and relations whose
    ''' RelatingType is IfcElementType or IfcTypeProduct are walked again by calling this method on
    ''' the relation. processedIds and stringIndexes are passed through unchanged, so every level
    ''' shares them.
    ''' </summary>
    Private Shared Sub ProcessEntityRecords(ByVal instance As Long, ByVal dataRow As Row, ByVal sheetName As String, ByVal isType As Boolean, ByVal settings As ImportSettings, ByVal version As IfcVersion, ByVal processedIds As HashSet(Of Integer), ByVal stringIndexes As Dictionary(Of String, Integer), ByVal context As ClassificationKind)

        Dim relations As Long = 0L
        Dim entityName = String.Empty

        ' A zero return means the attribute could not be read, and then nothing is imported for
        ' this instance.
        If ListAccessor.GetAttribute(instance, "IsDefinedByACD170FBBF84EC1BBB18B669BB7F7561", 2L, relations) <> 0L Then

            Dim relationCount As Long = 0L
            Dim relationIndex As Long = 0L

            relationCount = ListAccessor.GetMemberCount(relations)
            While (relationIndex < relationCount)

                Dim relation As Long = 0L
                ' Aggregate members that resolve to 0 are skipped. The index still advances at the
                ' end of the loop, so a bad member cannot stall it.
                Call ListAccessor.GetAggregateElement(relations, relationIndex, 6L, relation)

                If (relation <> 0) Then
                    entityName = ArrayMarshal.GetEntityName(ListAccessor.GetInstanceEntity(relation))
                    If entityName.Equals("ifcrelationshipaggregates", StringComparison.OrdinalIgnoreCase) Then

                        Call ImportPropertyValue(relation, dataRow, sheetName, isType, settings, version, processedIds, stringIndexes, context)

                    ElseIf entityName.Equals("ifcreldefinesbytype", StringComparison.OrdinalIgnoreCase) Then

                        Dim relatingType As String = String.Empty
                        relatingType = ArrayMarshal.GetReferencedEntityName(relation, "RelatingType", settings.GetModel())
                        If (Not String.IsNullOrEmpty(relatingType)) Then
                            ' Only these two relating entity names lead to recursion. Relations to
                            ' other type entities are ignored.
                            If (relatingType.Equals("IfcElementType", StringComparison.OrdinalIgnoreCase) OrElse relatingType.Equals("IfcTypeProduct", StringComparison.OrdinalIgnoreCase)) Then

                                ProcessEntityRecords(relation, dataRow, sheetName, isType, settings, version, processedIds, stringIndexes, context)

                            End If
                        End If

                    End If
                End If
                relationIndex = (relationIndex + 1L)

            End While
        End If

    End Sub

End Class
End Namespace
