' Reads single-valued attributes of an IFC entity instance through the engine's SDAI calls and
' stores them as typed cells on a table row, creating each matching column the first time it is
' needed. Four group methods each pass a fixed list of property-set and attribute names, all taken
' from string resources, to AddFlatPropertyColumn, and each group is switched on or off by its own
' resource flag. AddFlatPropertyColumn reads the value according to the requested column type.
' When the table lacks the column key, it creates and classifies the column and records an
' AttributeIdentity in the caller's list. It then writes the cell unless that cell is locked.
' TableHasClassification is a separate check that an entity's table exists and carries the
' inheritance hierarchy classification.
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.Libraries.IFC2x3
Imports Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex
Imports Belritro.simplebim.Developer.Core.Units

Namespace CubeImport
    Partial Friend Class ClassificationWriter

        ''' <summary>
        ''' Returns True only when the entity name yields a non-empty identity key, a table exists
        ''' under that key, and that table lists the inheritance hierarchy classification chosen by
        ''' a resource string.
        ''' </summary>
        Private Shared Function TableHasClassification(entityName As String, model As Model) As Boolean
            Dim entityKey As String = String.Empty
            Dim classification As ClassificationBase = Nothing

            ' Both lookups run before any check, so the classification is fetched from the cube
            ' even when the entity key turns out to be empty.
            entityKey = Identities.GetEntityIdentityKey(entityName)
            classification = model.Cube.Classifications.Item(Classifications.GetInheritanceHierarchyKey(StringResources.StringResources.GetString(14242)))

            ' An empty or Nothing key means the entity has no identity, so there is no table to
            ' inspect.
            If String.IsNullOrEmpty(entityKey) Then
                Return False
            End If

            Dim entityTable As Table = Nothing
            entityTable = model.Tables.Item(entityKey)

            ' A missing table and a table without the classification key are treated the same, and
            ' both give False.
            If entityTable Is Nothing OrElse Not entityTable.Classifications.Contains(classification.Key) Then
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Adds four flat property columns in a fixed order: a measure value, a Unicode string, a
        ''' double and a Unicode string. The group runs only while resource flag 168 is off.
        ''' </summary>
        Private Shared Sub AddFlatPropertyColumns(elementTable As Table, newIfcElementRow As Row, attrIdentity As String, attr As Long, useFlatIdentity As Boolean, resolveReferences As Boolean, classification As ClassificationBase, ModelToFill As Model, identityAndValueList As List(Of AttributeIdentity))
            If Not StringResources.StringResources.GetFlag(168) Then
                AddFlatPropertyColumn(elementTable, newIfcElementRow, attrIdentity, attr, StringResources.StringResources.GetString(14274), StringResources.StringResources.GetString(14322), ColumnType.MeasureValue, UnitType.Undefined, False, useFlatIdentity, resolveReferences, classification, ModelToFill, identityAndValueList)
                AddFlatPropertyColumn(elementTable, newIfcElementRow, attrIdentity, attr, StringResources.StringResources.GetString(14346), StringResources.StringResources.GetString(14394), ColumnType.[String], UnitType.None, True, useFlatIdentity, resolveReferences, classification, ModelToFill, identityAndValueList)
                AddFlatPropertyColumn(elementTable, newIfcElementRow, attrIdentity, attr, StringResources.StringResources.GetString(14426), StringResources.StringResources.GetString(14474), ColumnType.[Double], UnitType.None, False, useFlatIdentity, resolveReferences, classification, ModelToFill, identityAndValueList)
                AddFlatPropertyColumn(elementTable, newIfcElementRow, attrIdentity, attr, StringResources.StringResources.GetString(14498), StringResources.StringResources.GetString(14546), ColumnType.[String], UnitType.None, True, useFlatIdentity, resolveReferences, classification, ModelToFill, identityAndValueList)
            End If
        End Sub

        ''' <summary>
        ''' Adds ten measure-value columns, all with an undefined unit. Unlike the other three
        ''' groups, this one runs when its flag (172) is on rather than off.
        ''' </summary>
        Private Shared Sub AddQuantityColumns(elementTable As Table, newIfcElementRow As Row, attrIdentity As String, attr As Long, useFlatIdentity As Boolean, resolveReferences As Boolean, classification As ClassificationBase, ModelToFill As Model, identityAndValueList As List(Of AttributeIdentity))
            If StringResources.StringResources.GetFlag(172) Then
                AddFlatPropertyColumn(elementTable, newIfcElementRow, attrIdentity, attr, StringResources.StringResources.GetString(14576), StringResources.StringResources.GetString(14626), ColumnType.MeasureValue, UnitType.Undefined, False, useFlatIdentity, resolveReferences, classification, ModelToFill, identityAndValueList)
                AddFlatPropertyColumn(elementTable, newIfcElementRow, attrIdentity, attr, StringResources.StringResources.GetString(14652), StringResources.StringResources.GetString(14702), ColumnType.MeasureValue, UnitType.Undefined, False, useFlatIdentity, resolveReferences, classification, ModelToFill, identityAndValueList)
                AddFlatPropertyColumn(elementTable, newIfcElementRow, attrIdentity, attr, StringResources.StringResources.GetString(14736), StringResources.StringResources.GetString(14786), ColumnType.MeasureValue, UnitType.Undefined, False, useFlatIdentity, resolveReferences, classification, ModelToFill, identityAndValueList)
                AddFlatPropertyColumn(elementTable, newIfcElementRow, attrIdentity, attr, StringResources.StringResources.GetString(14818), StringResources.StringResources.GetString(14868), ColumnType.MeasureValue, UnitType.Undefined, False, useFlatIdentity, resolveReferences, classification, ModelToFill, identityAndValueList)
                AddFlatPropertyColumn(elementTable, newIfcElementRow, attrIdentity, attr, StringResources.StringResources.GetString(14908), StringResources.StringResources.GetString(14958), ColumnType.MeasureValue, UnitType.Undefined, False, useFlatIdentity, resolveReferences, classification, ModelToFill, identityAndValueList)
                AddFlatPropertyColumn(elementTable, newIfcElementRow, attrIdentity, attr, StringResources.StringResources.GetString(14994), StringResources.StringResources.GetString(15044), ColumnType.MeasureValue, UnitType.Undefined, False, useFlatIdentity, resolveReferences, classification, ModelToFill, identityAndValueList)
                AddFlatPropertyColumn(elementTable, newIfcElementRow, attrIdentity, attr, StringResources.StringResources.GetString(15074), StringResources.StringResources.GetString(15124), ColumnType.MeasureValue, UnitType.Undefined, False, useFlatIdentity, resolveReferences, classification, ModelToFill, identityAndValueList)
                AddFlatPropertyColumn(elementTable, newIfcElementRow, attrIdentity, attr, StringResources.StringResources.GetString(15152), StringResources.StringResources.GetString(15202), ColumnType.MeasureValue, UnitType.Undefined, False, useFlatIdentity, resolveReferences, classification, ModelToFill, identityAndValueList)
                AddFlatPropertyColumn(elementTable, newIfcElementRow, attrIdentity, attr, StringResources.StringResources.GetString(15236), StringResources.StringResources.GetString(15286), ColumnType.MeasureValue, UnitType.Undefined, False, useFlatIdentity, resolveReferences, classification, ModelToFill, identityAndValueList)
                AddFlatPropertyColumn(elementTable, newIfcElementRow, attrIdentity, attr, StringResources.StringResources.GetString(15320), StringResources.StringResources.GetString(15370), ColumnType.MeasureValue, UnitType.Undefined, False, useFlatIdentity, resolveReferences, classification, ModelToFill, identityAndValueList)
            End If
        End Sub

        ''' <summary>
        ''' Adds two Unicode string columns followed by two measure-value columns. The group runs
        ''' only while resource flag 176 is off.
        ''' </summary>
        Private Shared Sub AddDescriptiveColumns(elementTable As Table, newIfcElementRow As Row, attrIdentity As String, attr As Long, useFlatIdentity As Boolean, resolveReferences As Boolean, classification As ClassificationBase, ModelToFill As Model, identityAndValueList As List(Of AttributeIdentity))
            If Not StringResources.StringResources.GetFlag(176) Then
                AddFlatPropertyColumn(elementTable, newIfcElementRow, attrIdentity, attr, StringResources.StringResources.GetString(15396), StringResources.StringResources.GetString(15448), ColumnType.[String], UnitType.None, True, useFlatIdentity, resolveReferences, classification, ModelToFill, identityAndValueList)
                AddFlatPropertyColumn(elementTable, newIfcElementRow, attrIdentity, attr, StringResources.StringResources.GetString(15478), StringResources.StringResources.GetString(15530), ColumnType.[String], UnitType.None, True, useFlatIdentity, resolveReferences, classification, ModelToFill, identityAndValueList)
                AddFlatPropertyColumn(elementTable, newIfcElementRow, attrIdentity, attr, StringResources.StringResources.GetString(15560), StringResources.StringResources.GetString(15612), ColumnType.MeasureValue, UnitType.Undefined, False, useFlatIdentity, resolveReferences, classification, ModelToFill, identityAndValueList)
                AddFlatPropertyColumn(elementTable, newIfcElementRow, attrIdentity, attr, StringResources.StringResources.GetString(15636), StringResources.StringResources.GetString(15688), ColumnType.MeasureValue, UnitType.Undefined, False, useFlatIdentity, resolveReferences, classification, ModelToFill, identityAndValueList)
            End If
        End Sub

        ''' <summary>
        ''' Adds four measure-value columns followed by four double columns, none read as Unicode.
        ''' The group runs only while resource flag 180 is off.
        ''' </summary>
        Private Shared Sub AddPropertyColumns(elementTable As Table, newIfcElementRow As Row, attrIdentity As String, attr As Long, useFlatIdentity As Boolean, resolveReferences As Boolean, classification As ClassificationBase, ModelToFill As Model, identityAndValueList As List(Of AttributeIdentity))
            If Not StringResources.StringResources.GetFlag(180) Then
                AddFlatPropertyColumn(elementTable, newIfcElementRow, attrIdentity, attr, StringResources.StringResources.GetString(15720), StringResources.StringResources.GetString(15774), ColumnType.MeasureValue, UnitType.Undefined, False, useFlatIdentity, resolveReferences, classification, ModelToFill, identityAndValueList)
                AddFlatPropertyColumn(elementTable, newIfcElementRow, attrIdentity, attr, StringResources.StringResources.GetString(15800), StringResources.StringResources.GetString(15854), ColumnType.MeasureValue, UnitType.Undefined, False, useFlatIdentity, resolveReferences, classification, ModelToFill, identityAndValueList)
                AddFlatPropertyColumn(elementTable, newIfcElementRow, attrIdentity, attr, StringResources.StringResources.GetString(15888), StringResources.StringResources.GetString(15942), ColumnType.MeasureValue, UnitType.Undefined, False, useFlatIdentity, resolveReferences, classification, ModelToFill, identityAndValueList)
                AddFlatPropertyColumn(elementTable, newIfcElementRow, attrIdentity, attr, StringResources.StringResources.GetString(15978), StringResources.StringResources.GetString(16032), ColumnType.MeasureValue, UnitType.Undefined, False, useFlatIdentity, resolveReferences, classification, ModelToFill, identityAndValueList)
                AddFlatPropertyColumn(elementTable, newIfcElementRow, attrIdentity, attr, StringResources.StringResources.GetString(16068), StringResources.StringResources.GetString(16122), ColumnType.[Double], UnitType.None, False, useFlatIdentity, resolveReferences, classification, ModelToFill, identityAndValueList)
                AddFlatPropertyColumn(elementTable, newIfcElementRow, attrIdentity, attr, StringResources.StringResources.GetString(16162), StringResources.StringResources.GetString(16216), ColumnType.[Double], UnitType.None, False, useFlatIdentity, resolveReferences, classification, ModelToFill, identityAndValueList)
                AddFlatPropertyColumn(elementTable, newIfcElementRow, attrIdentity, attr, StringResources.StringResources.GetString(16258), StringResources.StringResources.GetString(16312), ColumnType.[Double], UnitType.None, False, useFlatIdentity, resolveReferences, classification, ModelToFill, identityAndValueList)
                AddFlatPropertyColumn(elementTable, newIfcElementRow, attrIdentity, attr, StringResources.StringResources.GetString(16352), StringResources.StringResources.GetString(16406), ColumnType.[Double], UnitType.None, False, useFlatIdentity, resolveReferences, classification, ModelToFill, identityAndValueList)
            End If
        End Sub

        ''' <summary>
        ''' Reads one attribute of the instance attr and, if a value is found, ensures a column for
        ''' it on elementTable and writes the cell on newIfcElementRow. The caller's list receives
        ''' an entry only on calls where the column key was not yet on the table.
        ''' </summary>
        Private Shared Sub AddFlatPropertyColumn(elementTable As Table, newIfcElementRow As Row, attrIdentity As String, attr As Long, propertySetName As String, attributeName As String, valueType As ColumnType, unit As UnitType, readAsUnicode As Boolean, useFlatIdentity As Boolean, resolveReferences As Boolean, classification As ClassificationBase, ModelToFill As Model, ByRef identityAndValueList As List(Of AttributeIdentity))
            ' Every group method routes through here, so turning flag 184 on suppresses all of
            ' their columns at once.
            If StringResources.StringResources.GetFlag(184) Then
                Return
            End If

            Dim column As ColumnBase = Nothing
            Dim identity As SemanticIdentity = Nothing
            Dim unitText As String = String.Empty
            Dim value As Object = Nothing
            ' unitText keeps its initial value for the whole method, so the key, the identity and
            ' the recorded entry are all built from the same property-set, attribute and unit
            ' inputs. This one key is used for the existence check, the lookup and the list entry.
            Dim columnKey As String = Identities.GetFlatPropertySingleValueIdentityKey(propertySetName, attributeName, unitText)
            Dim identityAndValue As AttributeIdentity

            If valueType = ColumnType.[String] Then
                If readAsUnicode Then
                    Dim textPointer As Long
                    ' A non-zero return is taken to mean the attribute is set; on zero the value
                    ' stays Nothing and the method returns before touching the table.
                    If IfcEngine.sdaiGetAttrBN(attr, attributeName, sdaiUNICODE, textPointer) <> 0 Then
                        Dim text As String = String.Empty
                        ' The characters to strip come from a resource string and are removed from
                        ' both ends of the text.
                        Dim trimChars As Char() = StringResources.StringResources.GetString(16448).ToCharArray()
                        text = UnicodePointerToString(textPointer)
                        ' Text that is Nothing or empty after conversion leaves value unset. Text
                        ' made only of trim characters becomes an empty string, which is still
                        ' written as a cell.
                        If Not String.IsNullOrEmpty(text) Then
                            text = text.TrimEnd(trimChars)
                            text = text.TrimStart(trimChars)
                            value = text
                        End If
                    End If
                Else
                    ' Non-Unicode strings go through ReadNamedAttribute with the caller's
                    ' resolveReferences setting, and a Nothing result leaves value unset.
                    Dim namedValue As String = ReadNamedAttribute(attr, attributeName, resolveReferences)
                    If namedValue IsNot Nothing Then
                        value = namedValue
                    End If
                End If
            ElseIf valueType = ColumnType.[Double] Then
                Dim realValue As Double = 0
                ' The REAL is boxed as a Double, which the write step later unboxes with
                ' DirectCast.
                If IfcEngine.sdaiGetAttrBN(attr, attributeName, IfcEngine.sdaiREAL, realValue) <> 0 Then
                    value = realValue
                End If
            ElseIf valueType = ColumnType.MeasureValue Then
                Dim measureValue As Double = 0
                ' Measure values are read as the same REAL. The unit parameter is not applied
                ' here; it is used only when a new column is created.
                If IfcEngine.sdaiGetAttrBN(attr, attributeName, IfcEngine.sdaiREAL, measureValue) <> 0 Then
                    value = measureValue
                End If
            ElseIf valueType = ColumnType.[Integer] Then
                Dim integerValue As Long = 0
                ' The attribute is read into a Long and narrowed to Integer only when the cell is
                ' written.
                If IfcEngine.sdaiGetAttrBN(attr, attributeName, sdaiINTEGER, integerValue) <> 0 Then
                    value = integerValue
                End If
            ElseIf valueType = ColumnType.[Boolean] Then
                Dim booleanPointer As Long
                ' The boolean is read as Unicode text. Exact equality with one resource string
                ' gives True, and any other successfully read text, including empty, gives False.
                ' Only a failed read leaves value Nothing.
                If IfcEngine.sdaiGetAttrBN(attr, attributeName, sdaiUNICODE, booleanPointer) <> 0 Then
                    Dim booleanText As String = UnicodePointerToString(booleanPointer)
                    If booleanText = StringResources.StringResources.GetString(16454) Then
                        value = True
                    Else
                        value = False
                    End If
                End If
            ElseIf valueType = ColumnType.Logical Then
                ' The logical is read as named text and matched against three resource strings,
                ' which map to True, False and Unknown.
                Dim logicalText As String = ReadNamedAttribute(attr, attributeName, resolveReferences)
                If logicalText IsNot Nothing Then
                    Select Case logicalText
                        Case StringResources.StringResources.GetString(16464)
                            value = LogicalType.[True]
                        Case StringResources.StringResources.GetString(16474)
                            value = LogicalType.[False]
                        Case StringResources.StringResources.GetString(16484)
                            value = LogicalType.Unknown
                        ' Unmatched text only raises a warning naming the text, the attribute and
                        ' the table. value stays Nothing, so the method returns at the next check
                        ' without creating a column or writing a cell.
                        Case Else
                            Belritro.simplebim.Developer.Core.Application.ReportWarning(String.Format(StringResources.StringResources.GetString(16494), logicalText, attributeName, elementTable.Name))
                    End Select
                End If
            End If

            ' Because nothing is created before this point, a table gains a column only once some
            ' element actually has a readable value for that attribute.
            If value Is Nothing Then
                Return
            End If

            ' The column is created on the first element that has a value, and later elements
            ' reuse it through the same key.
            If Not elementTable.Columns.Contains(columnKey) Then
                If useFlatIdentity Then
                    identity = Identities.GetFlatPropertySingleValueIdentity(elementTable.Name, propertySetName, attributeName, unitText, valueType.ToString(), ModelToFill)
                Else
                    identity = Identities.GetFlatPropertySingleValueIdentity(elementTable.Name, propertySetName, attributeName, unitText, valueType.ToString(), ModelToFill)
                End If

                ' For ColumnType.Unknown an identity is still built but no column is added.
                If valueType <> ColumnType.Unknown Then
                    If valueType = ColumnType.MeasureValue Then
                        ' Measure-value columns are created from a unit rather than a value type;
                        ' every group in this file passes UnitType.Undefined for them.
                        column = elementTable.Columns.Add(identity, unit, AggregationType.Unknown)
                    Else
                        column = elementTable.Columns.Add(identity, valueType, AggregationType.Unknown)
                    End If
                    ' Each newly created column is tagged with the caller's classification key, so
                    ' columns are classified only at creation.
                    column.Classifications.Add(classification.Key)
                End If
            End If

            ' The column is fetched again by key so that newly created and already existing
            ' columns both reach the cell write below.
            column = elementTable.Columns(columnKey)

            ' identity is assigned only in the creation branch, so the list gains one entry per
            ' call that met a new key, holding that element's value. For example, if the first
            ' element read 2.5, the entry stores "2.5" with the type name as Category, and later
            ' elements add nothing.
            If value IsNot Nothing AndAlso identity IsNot Nothing Then
                identityAndValue.IdentityKey2 = columnKey
                identityAndValue.Value = value.ToString()
                identityAndValue.Category = valueType.ToString()
                identityAndValue.IdentityKey1 = propertySetName
                identityAndValue.TypeName = attributeName
                identityAndValue.Detail = unitText
                identityAndValue.Origin = StringResources.StringResources.GetString(16572)
                identityAndValueList.Add(identityAndValue)
            End If

            ' A locked cell keeps its current content, and the new value is dropped for this row.
            If column Is Nothing OrElse newIfcElementRow.Cells.Item(column.Key).Status = CellStatus.Locked Then
                Return
            End If

            ' Each DirectCast matches the type boxed in the read branch with the same valueType.
            ' For example, a measure read as 2.5 becomes New MeasureValue(2.5), while a Double
            ' column stores 2.5 directly.
            If valueType = ColumnType.[String] Then
                newIfcElementRow.Cells.Add(column.Key, DirectCast(value, String))
            ElseIf valueType = ColumnType.[Double] Then
                newIfcElementRow.Cells.Add(column.Key, DirectCast(value, Double))
            ElseIf valueType = ColumnType.MeasureValue Then
                newIfcElementRow.Cells.Add(column.Key, New MeasureValue(DirectCast(value, Double)))
            ElseIf valueType = ColumnType.[Integer] Then
                ' CInt narrows the Long read earlier, so a value outside the Int32 range raises an
                ' OverflowException.
                newIfcElementRow.Cells.Add(column.Key, CInt(value))
            ElseIf valueType = ColumnType.[Boolean] Then
                newIfcElementRow.Cells.Add(column.Key, DirectCast(value, Boolean))
            ElseIf valueType = ColumnType.Logical Then
                newIfcElementRow.Cells.Add(column.Key, DirectCast(value, LogicalType))
            End If
        End Sub

    End Class
End Namespace
