' Reads attribute values of one IFC element from the IFC engine and writes them as cells into a
' DataCube row, creating the table's columns on first use. PopulateColumns picks which attributes
' to read from the element's class name and calls one of three readers: plain string, dot-trimmed
' string or boolean. Each reader finds or creates the column, fetches the value, adds a cell only
' when a value exists, and records the identity and value in the shared identityAndValueList. The
' readers always return the column, even without a value, so PopulateColumns can add the mandatory
' classification to it.
Imports Belritro.simplebim.Developer.Core
Imports FeatureFlags

Namespace DataCubeInterop
    Partial Friend Class DataCubeAccessors

        ''' <summary>
        ''' Fills one row for one element, where element is the engine handle passed straight to the
        ''' attribute reads. The first four string attributes are read for every class, the third
        ''' only when HasInheritedClassification is true. The class-specific groups follow, and
        ''' their order decides the order in which columns are first created in the table.
        ''' </summary>
        Private Shared Sub PopulateColumns(ByVal row As DataCube.DataModel.Row, ByVal element As Long, ByVal className As String, ByVal classification As DataCube.Identification.ClassificationBase, ByVal model As DataCube.DataModel.Model, ByVal ReadSystems As Boolean, ByVal identityAndValueList As List(Of StringRecords.StringRecord))
            AddStringCells(row, element, StringLookup.GetString(12762), StringLookup.GetString(12780), ReadSystems, classification, model, identityAndValueList)
            AddStringCells(row, element, StringLookup.GetString(12792), StringLookup.GetString(12810), ReadSystems, classification, model, identityAndValueList)
            If HasInheritedClassification(className, model) Then
                AddStringCells(row, element, StringLookup.GetString(12836), StringLookup.GetString(12868), ReadSystems, classification, model, identityAndValueList)
            End If
            AddStringCells(row, element, StringLookup.GetString(12878), StringLookup.GetString(12910), ReadSystems, classification, model, identityAndValueList)

            ' The attribute named by className is read as a trimmed string, and its column is
            ' marked mandatory even when this element has no value for it.
            AddMandatoryClassification(AddTrimmedStringCells(row, element, className, StringLookup.GetString(12936), ReadSystems, classification, model, identityAndValueList))

            ' The name checks ignore case. In this first chain, and in the second one below, at
            ' most one branch runs for a given className. Both chains and the final check are
            ' evaluated separately.
            If className.Equals(StringLookup.GetString(12968), StringComparison.OrdinalIgnoreCase) Then
                AddMandatoryClassification(AddBooleanCells(row, element, StringLookup.GetString(12996), StringLookup.GetString(13024), ReadSystems, classification, model, identityAndValueList))
                AddMandatoryClassification(AddBooleanCells(row, element, StringLookup.GetString(13076), StringLookup.GetString(13104), ReadSystems, classification, model, identityAndValueList))
                AddMandatoryClassification(AddTrimmedStringCells(row, element, StringLookup.GetString(13124), StringLookup.GetString(13152), ReadSystems, classification, model, identityAndValueList))
                AddMandatoryClassification(AddTrimmedStringCells(row, element, StringLookup.GetString(13188), StringLookup.GetString(13216), ReadSystems, classification, model, identityAndValueList))
            ElseIf className.Equals(StringLookup.GetString(13246), StringComparison.OrdinalIgnoreCase) Then
                ' In this branch the boolean and the first string attribute are read without the
                ' mandatory classification, and only the trimmed string column is marked
                ' mandatory.
                AddBooleanCells(row, element, StringLookup.GetString(13272), StringLookup.GetString(13298), ReadSystems, classification, model, identityAndValueList)
                AddStringCells(row, element, StringLookup.GetString(13350), StringLookup.GetString(13376), ReadSystems, classification, model, identityAndValueList)
                AddMandatoryClassification(AddTrimmedStringCells(row, element, StringLookup.GetString(13428), StringLookup.GetString(13454), ReadSystems, classification, model, identityAndValueList))
            End If

            ' This chain has the same pattern as the one above, with its own class names and
            ' attributes.
            If className.Equals(StringLookup.GetString(13484), StringComparison.OrdinalIgnoreCase) Then
                AddMandatoryClassification(AddBooleanCells(row, element, StringLookup.GetString(13516), StringLookup.GetString(13548), ReadSystems, classification, model, identityAndValueList))
                AddMandatoryClassification(AddBooleanCells(row, element, StringLookup.GetString(13600), StringLookup.GetString(13632), ReadSystems, classification, model, identityAndValueList))
                AddMandatoryClassification(AddTrimmedStringCells(row, element, StringLookup.GetString(13652), StringLookup.GetString(13684), ReadSystems, classification, model, identityAndValueList))
                AddMandatoryClassification(AddTrimmedStringCells(row, element, StringLookup.GetString(13720), StringLookup.GetString(13752), ReadSystems, classification, model, identityAndValueList))
            ElseIf className.Equals(StringLookup.GetString(13782), StringComparison.OrdinalIgnoreCase) Then
                AddBooleanCells(row, element, StringLookup.GetString(13812), StringLookup.GetString(13842), ReadSystems, classification, model, identityAndValueList)
                AddStringCells(row, element, StringLookup.GetString(13894), StringLookup.GetString(13924), ReadSystems, classification, model, identityAndValueList)
                AddMandatoryClassification(AddTrimmedStringCells(row, element, StringLookup.GetString(13982), StringLookup.GetString(14012), ReadSystems, classification, model, identityAndValueList))
            End If

            ' A single boolean attribute marked mandatory, read only for this one class name.
            If className.Equals(StringLookup.GetString(14048), StringComparison.OrdinalIgnoreCase) Then
                AddMandatoryClassification(AddBooleanCells(row, element, StringLookup.GetString(14084), StringLookup.GetString(14120), ReadSystems, classification, model, identityAndValueList))
            End If
        End Sub

        ' Read the values
        Private Shared Function AddStringCells(ByVal row As DataCube.DataModel.Row, ByVal element As Long, ByVal entityName As String, ByVal attributeName As String, ByVal ReadSystems As Boolean, ByVal classification As DataCube.Identification.ClassificationBase, ByVal model As DataCube.DataModel.Model, ByRef identityAndValueList As List(Of StringRecords.StringRecord)) As DataCube.DataModel.ColumnBase
            Dim Col As DataCube.DataModel.ColumnBase = Nothing
            Dim PAV As StringRecords.StringRecord = Nothing
            Dim TypeAttributeIdentity As String = ""
            Dim CapturedValue As String = ""

            '# Get Column using custom column name based on IFC Spec
            TypeAttributeIdentity = Libraries.IFC4.Identities.GetFlatAttributeIdentityKeyForType(attributeName)
            ' The column is looked up by the flat identity key built from attributeName alone.
            ' When the table has no such column, a string column is created, so the first row that
            ' reaches an attribute creates the column and later rows that find it reuse it.
            If Not row.Table.TryGetColumn(TypeAttributeIdentity, Col) Then : Col = CreateStringColumn(row.Table, attributeName, classification, model) : End If

            ' ReadSystems is passed through to the engine read unchanged.
            CapturedValue = IfcInterop.IfcEngineInterop.GetNamedAttribute(element, attributeName, ReadSystems)

            ' A null or empty result writes no cell and adds no record, but the column created
            ' above stays in the table and is still returned.
            If Not String.IsNullOrEmpty(CapturedValue) Then
                row.Cells.Add(Col.Key, New DataCube.DataModel.CellValues.StringValue(CapturedValue))

                ' The record holds the identity key in _name, the captured value in _type, and the
                ' attribute name in _category. _path and _description come from the string table.
                PAV._name = TypeAttributeIdentity
                PAV._type = CapturedValue
                PAV._path = StringLookup.GetString(14150)
                PAV._category = attributeName
                PAV._description = StringLookup.GetString(14166)

                ' Contains stops an equal record from being added twice. Two elements with the
                ' same attribute value therefore produce one entry, while a different value
                ' produces another.
                If Not identityAndValueList.Contains(PAV) Then : identityAndValueList.Add(PAV) : End If
            End If

            ' Returned whether or not a cell was written, so callers can classify the column
            ' regardless.
            Return Col
        End Function

        ' Read the values
        Private Shared Function AddTrimmedStringCells(ByVal row As DataCube.DataModel.Row, ByVal element As Long, ByVal entityName As String, ByVal attributeName As String, ByVal ReadSystems As Boolean, ByVal classification As DataCube.Identification.ClassificationBase, ByVal model As DataCube.DataModel.Model, ByRef identityAndValueList As List(Of StringRecords.StringRecord)) As DataCube.DataModel.ColumnBase
            Dim kR As DataCube.DataModel.ColumnBase = Nothing
            Dim PAV As StringRecords.StringRecord = Nothing
            Dim TypeAttributeIdentityName As String = ""
            Dim CapturedValue As String = ""

            '# Get Column using custom column name based on IFC Spec
            TypeAttributeIdentityName = Libraries.IFC4.Identities.GetFlatAttributeIdentityKeyForType(attributeName)
            ' Same lookup-or-create step as in AddStringCells, so trimmed and plain string
            ' attributes share one kind of column.
            If Not row.Table.TryGetColumn(TypeAttributeIdentityName, kR) Then : kR = CreateStringColumn(row.Table, attributeName, classification, model) : End If

            CapturedValue = IfcInterop.IfcEngineInterop.GetNamedAttribute(element, attributeName, ReadSystems)

            ' Leading and trailing dots are stripped, so a value such as ".ABC." becomes "ABC". A
            ' value made only of dots becomes empty and is skipped below. The Nothing check comes
            ' first because trimming Nothing would throw.
            If CapturedValue IsNot Nothing Then : CapturedValue = CapturedValue.TrimEnd("."c).TrimStart("."c) : End If

            If Not String.IsNullOrEmpty(CapturedValue) Then
                'Column must be String Column
                row.Cells.Add(kR.Key, New DataCube.DataModel.CellValues.StringValue(CapturedValue))

                'For these custom columns that don't belong to our schema a flat naming convection is required
                PAV._name = TypeAttributeIdentityName
                PAV._type = CapturedValue
                PAV._path = StringLookup.GetString(14182)
                PAV._category = attributeName
                PAV._description = StringLookup.GetString(14198)

                ' As in AddStringCells, the record stores the trimmed value, so values that differ
                ' only in their surrounding dots yield one entry.
                If Not identityAndValueList.Contains(PAV) Then : identityAndValueList.Add(PAV) : End If
            End If

            ' Returned even when the value was missing or trimmed to empty.
            Return kR
        End Function

        ' Read the values
        Private Shared Function AddBooleanCells(ByVal row As DataCube.DataModel.Row, ByVal element As Long, ByVal entityName As String, ByVal attributeName As String, ByVal ReadSystems As Boolean, ByVal classification As DataCube.Identification.ClassificationBase, ByVal model As DataCube.DataModel.Model, ByRef identityAndValueList As List(Of StringRecords.StringRecord)) As DataCube.DataModel.ColumnBase
            Dim Col As DataCube.DataModel.ColumnBase = Nothing
            Dim PAV As StringRecords.StringRecord = Nothing
            Dim TypeAttributeIdentity As String = ""
            Dim CapturedValue As DataCube.DataModel.CellValues.BooleanValue = Nothing

            '# Get Column using custom column name based on IFC Spec
            Dim attributeMember As Long = 0
            TypeAttributeIdentity = Libraries.IFC4.Identities.GetFlatAttributeIdentityKeyForType(attributeName)
            ' When the column is not found, a boolean column is created through
            ' GetOrCreateBooleanColumn instead of a string column. row.Table.Name and entityName
            ' are passed along to it.
            If Not row.Table.TryGetColumn(TypeAttributeIdentity, Col) Then : Col = GetOrCreateBooleanColumn(row.Table, row.Table.Name, entityName, attributeName, classification, model) : End If

            ' The attribute is read directly from the engine as a Unicode string pointer into
            ' attributeMember. A zero result means nothing was read, so the column is returned
            ' without a cell or a record.
            If Modules.IFC4Dravarex.IfcEngine.sdaiGetAttrBN(element, attributeName, sdaiUNICODE, attributeMember) = 0 Then
                Return Col
            End If

            ' The value becomes True only when the text equals one looked-up string exactly. Any
            ' other text, empty text included, becomes False, so a read that succeeds always
            ' writes a cell.
            Dim attributeText As String = IfcInterop.IfcEngineInterop.PointerToUnicodeString(attributeMember)
            If attributeText = StringLookup.GetString(14214) Then
                CapturedValue = New DataCube.DataModel.CellValues.BooleanValue(True)
            Else
                CapturedValue = New DataCube.DataModel.CellValues.BooleanValue(False)
            End If

            ' Unlike the string readers, this adds the unwrapped Value of the BooleanValue as the
            ' cell content.
            row.Cells.Add(Col.Key, CapturedValue.Value)

            PAV._name = TypeAttributeIdentity
            ' The boolean is stored in the record as its string form, "True" or "False", so each
            ' boolean attribute yields at most two distinct records.
            PAV._type = CapturedValue.Value.ToString
            PAV._path = StringLookup.GetString(14224)
            PAV._category = attributeName
            PAV._description = StringLookup.GetString(14242)

            If Not identityAndValueList.Contains(PAV) Then : identityAndValueList.Add(PAV) : End If

            Return Col
        End Function

        '
        '# COLUMNS
        '

        Private Shared Sub AddMandatoryClassification(ByVal column As DataCube.DataModel.ColumnBase)
            ' A Nothing column is skipped. Otherwise the Express mandatory classification of the
            ' column's own cube is added to the column's classifications.
            If Not column Is Nothing Then : column.Classifications.Add(Libraries.DC.Classifications.GetExpressMandatoryClassification(column.Cube)) : End If
        End Sub

        ' Originally we decided to prevent creating of duplicate columns. This becomes more complicated because this must also be checked on import of existing projects. Inside semantic it will lead to complications and that's wghy this is turned off.
        Private Shared Function CreateStringColumn(ByVal table As DataCube.DataModel.Table, ByVal attributeName As String, ByVal classification As DataCube.Identification.ClassificationBase, ByVal model As DataCube.DataModel.Model) As DataCube.DataModel.Columns.StringColumn
            Dim Id As DataCube.Identification.SemanticIdentity
            Dim Col As DataCube.DataModel.Columns.StringColumn

            ' The identity comes from the attribute name and the model's cube, not from the table,
            ' so tables in the same cube use the same identity for the same attribute name.
            Id = Libraries.IFC4.Identities.GetFlatAttributeIdentityForType(attributeName, model.Cube)
            Col = table.Columns.Add(Id, DataCube.DataModel.Columns.ColumnType.String)

            ' The new column is tagged with the key of the classification passed down from
            ' PopulateColumns. This is a separate tag from the mandatory one that the caller may
            ' add later.
            Col.Classifications.Add(classification.Key)

            Return Col
        End Function

        ''' <summary>
        ''' Builds a new boolean column whose identity is derived only from attributeName and the
        ''' model's cube. tableName and entityName are accepted but not used in the body.
        ''' </summary>
        Private Shared Function GetOrCreateBooleanColumn(ByVal table As DataCube.DataModel.Table, ByVal tableName As String, ByVal entityName As String, ByVal attributeName As String, ByVal classification As DataCube.Identification.ClassificationBase, ByVal model As DataCube.DataModel.Model) As DataCube.DataModel.Columns.BooleanColumn
            Dim Id As DataCube.Identification.SemanticIdentity
            Dim Col As DataCube.DataModel.Columns.BooleanColumn

            Id = Libraries.IFC4.Identities.GetFlatAttributeIdentityForType(attributeName, model.Cube)
            Col = table.Columns.Add(Id, DataCube.DataModel.Columns.ColumnType.Boolean)

            ' As with string columns, the column carries the caller's classification key from the
            ' moment it is created.
            Col.Classifications.Add(classification.Key)

            Return Col
        End Function

    End Class

End Namespace
