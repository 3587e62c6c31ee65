' Copies attribute values from an engine instance into the cells of a cube table row and records
' one AttributeIdentity per attribute in a shared list. WriteRowAttributes picks the attributes to
' write by comparing the entity name against resource strings, then hands each one to a
' plain-string, dot-trimmed-string or boolean adder. Each adder first looks for an existing column
' under the key from Identities.GetAttributeIdentityKeyForType. If none exists, it creates a typed
' column tagged with the classification's key. A cell is written only when a value was read, but
' an identity entry is built in every case and added unless the list already holds an equal one.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.Libraries.IFC2x3
Imports Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex

Namespace CubeImport
Partial Friend Class ClassificationWriter
#Region "Attributes"
    ''' <summary>
    ''' Writes attributes in a fixed order. The first, second, fourth and fifth are written for
    ''' every entity, and the third only when TableHasClassification reports that the entity's table
    ''' has a classification. The three trailing blocks add extra attributes only for particular
    ''' entity names.
    ''' </summary>
    Private Shared Sub WriteRowAttributes(targetRow As Row, instance As Long, entityName As String, classification As ClassificationBase, _
                        cubeModel As Model, isUnicode As Boolean, identityAndValueList As List(Of AttributeIdentity))
        AddStringAttribute(targetRow, instance, HiddenStrings.StringResources.GetString(16612), HiddenStrings.StringResources.GetString(16630), isUnicode, classification, cubeModel, identityAndValueList)
        AddStringAttribute(targetRow, instance, HiddenStrings.StringResources.GetString(16642), HiddenStrings.StringResources.GetString(16660), isUnicode, classification, cubeModel, identityAndValueList)
        If TableHasClassification(entityName, cubeModel) Then
            AddStringAttribute(targetRow, instance, HiddenStrings.StringResources.GetString(16686), HiddenStrings.StringResources.GetString(16718), isUnicode, classification, cubeModel, identityAndValueList)
        End If
        AddStringAttribute(targetRow, instance, HiddenStrings.StringResources.GetString(16728), HiddenStrings.StringResources.GetString(16760), isUnicode, classification, cubeModel, identityAndValueList)
        ' Unlike the other calls, this one passes the caller's entityName in the entityName
        ' position and a resource string as the attribute name.
        AddTrimmedStringAttribute(targetRow, instance, entityName, HiddenStrings.StringResources.GetString(16786), isUnicode, classification, cubeModel, identityAndValueList)
        ' Both sides are upper-cased, so the entity-name match ignores case. Each block is a
        ' separate If rather than an ElseIf chain, so every block is tested.
        If entityName.ToUpper() = HiddenStrings.StringResources.GetString(16818).ToUpper() Then
            AddBooleanAttribute(targetRow, instance, HiddenStrings.StringResources.GetString(16846), HiddenStrings.StringResources.GetString(16874), isUnicode, classification, cubeModel, identityAndValueList)
            AddBooleanAttribute(targetRow, instance, HiddenStrings.StringResources.GetString(16926), HiddenStrings.StringResources.GetString(16954), isUnicode, classification, cubeModel, identityAndValueList)
            AddTrimmedStringAttribute(targetRow, instance, HiddenStrings.StringResources.GetString(16974), HiddenStrings.StringResources.GetString(17002), isUnicode, classification, cubeModel, identityAndValueList)
            AddTrimmedStringAttribute(targetRow, instance, HiddenStrings.StringResources.GetString(17038), HiddenStrings.StringResources.GetString(17066), isUnicode, classification, cubeModel, identityAndValueList)
        End If
        If entityName.ToUpper() = HiddenStrings.StringResources.GetString(17096).ToUpper() Then
            AddBooleanAttribute(targetRow, instance, HiddenStrings.StringResources.GetString(17128), HiddenStrings.StringResources.GetString(17160), isUnicode, classification, cubeModel, identityAndValueList)
            AddBooleanAttribute(targetRow, instance, HiddenStrings.StringResources.GetString(17212), HiddenStrings.StringResources.GetString(17244), isUnicode, classification, cubeModel, identityAndValueList)
            AddTrimmedStringAttribute(targetRow, instance, HiddenStrings.StringResources.GetString(17264), HiddenStrings.StringResources.GetString(17296), isUnicode, classification, cubeModel, identityAndValueList)
            AddTrimmedStringAttribute(targetRow, instance, HiddenStrings.StringResources.GetString(17332), HiddenStrings.StringResources.GetString(17364), isUnicode, classification, cubeModel, identityAndValueList)
        End If
        If entityName.ToUpper() = HiddenStrings.StringResources.GetString(17394).ToUpper() Then
            AddBooleanAttribute(targetRow, instance, HiddenStrings.StringResources.GetString(17430), HiddenStrings.StringResources.GetString(17466), isUnicode, classification, cubeModel, identityAndValueList)
        End If
    End Sub

    ''' <summary>
    ''' Reads a named attribute as text and stores it unchanged. The list is passed ByRef, but the
    ''' method only adds to it and never replaces it.
    ''' </summary>
    Private Shared Sub AddStringAttribute(targetRow As Row, instance As Long, entityName As String, attributeName As String, isUnicode As Boolean, classification As ClassificationBase, cubeModel As Model, ByRef identityAndValueList As List(Of AttributeIdentity))
        Dim identity As AttributeIdentity
        Dim key As String
        Dim text As String
        text = String.Empty
        identity = New AttributeIdentity()
        text = ReadNamedAttribute(instance, attributeName, isUnicode)
        key = Identities.GetAttributeIdentityKeyForType(attributeName)
        Dim column As Columns.StringColumn
        ' Reuses a column already registered under this key. CType throws InvalidCastException if
        ' that column is not a StringColumn.
        If targetRow.Table.Columns.Contains(key) Then
            column = CType(targetRow.Table.Columns(key), Columns.StringColumn)
        Else
            column = GetOrCreateStringColumn(targetRow.Table, attributeName, classification, cubeModel)
        End If
        ' Null or empty text leaves the cell absent rather than storing an empty string, while the
        ' identity below still records the text as read.
        If Not String.IsNullOrEmpty(text) Then
            targetRow.Cells.Add(column.Key, New CellValues.StringValue(text))
        End If
        identity.IdentityKey2 = key
        identity.Value = text
        identity.Category = HiddenStrings.StringResources.GetString(17496)
        identity.TypeName = attributeName
        identity.Origin = HiddenStrings.StringResources.GetString(17512)
        ' Contains relies on AttributeIdentity's equality, so repeated calls for the same
        ' attribute add at most one equal entry.
        If Not identityAndValueList.Contains(identity) Then
            identityAndValueList.Add(identity)
        End If
    End Sub

    ''' <summary>
    ''' Same flow as AddStringAttribute, except that leading and trailing dots are removed before
    ''' the value is stored and recorded.
    ''' </summary>
    Private Shared Sub AddTrimmedStringAttribute(targetRow As Row, instance As Long, entityName As String, attributeName As String, isUnicode As Boolean, classification As ClassificationBase, cubeModel As Model, ByRef identityAndValueList As List(Of AttributeIdentity))
        Dim column As Columns.StringColumn
        Dim identity As AttributeIdentity
        Dim key As String
        Dim text As String
        text = String.Empty
        identity = New AttributeIdentity()
        Dim dot As Char = "."c
        text = ReadNamedAttribute(instance, attributeName, isUnicode)
        ' Only outer dots are removed. For example, "..A.B." becomes "A.B", and a value made only
        ' of dots becomes empty, so no cell is written for it.
        text = text.TrimEnd(dot).TrimStart(dot)
        key = Identities.GetAttributeIdentityKeyForType(attributeName)
        If targetRow.Table.Columns.Contains(key) Then
            column = CType(targetRow.Table.Columns(key), Columns.StringColumn)
        Else
            column = GetOrCreateStringColumn(targetRow.Table, attributeName, classification, cubeModel)
        End If
        ' The emptiness check runs after trimming, so a value that trims down to nothing produces
        ' no cell.
        If Not String.IsNullOrEmpty(text) Then
            targetRow.Cells.Add(column.Key, New CellValues.StringValue(text))
        End If
        identity.IdentityKey2 = key
        identity.Value = text
        identity.Category = HiddenStrings.StringResources.GetString(17528)
        identity.TypeName = attributeName
        identity.Origin = HiddenStrings.StringResources.GetString(17544)
        If Not identityAndValueList.Contains(identity) Then
            identityAndValueList.Add(identity)
        End If
    End Sub

    ''' <summary>
    ''' Reads the attribute through sdaiGetAttrBN as Unicode text regardless of isUnicode, then maps
    ''' that text to a boolean cell.
    ''' </summary>
    Private Shared Sub AddBooleanAttribute(targetRow As Row, instance As Long, entityName As String, attributeName As String, isUnicode As Boolean, classification As ClassificationBase, cubeModel As Model, ByRef identityAndValueList As List(Of AttributeIdentity))
        Dim column As Columns.BooleanColumn
        Dim identity As AttributeIdentity
        Dim key As String
        Dim cellValue As CellValues.BooleanValue
        cellValue = Nothing
        Dim valuePointer As Long = 0L
        identity = New AttributeIdentity()
        ' A zero return means no value was obtained, so cellValue stays Nothing. In that case no
        ' cell is written and the identity value becomes empty.
        If IfcEngine.sdaiGetAttrBN(instance, attributeName, sdaiUNICODE, valuePointer) <> 0L Then
            Dim text As String = UnicodePointerToString(valuePointer)
            ' Only an exact, case-sensitive match with the resource string yields True. Any other
            ' text that was read yields False.
            If text = HiddenStrings.StringResources.GetString(17560) Then
                cellValue = New CellValues.BooleanValue(True)
            Else
                cellValue = New CellValues.BooleanValue(False)
            End If
        End If
        key = Identities.GetAttributeIdentityKeyForType(attributeName)
        If targetRow.Table.Columns.Contains(key) Then
            ' As with strings, an existing column under this key must be a BooleanColumn, or the
            ' cast fails.
            column = CType(targetRow.Table.Columns(key), Columns.BooleanColumn)
        Else
            column = GetOrCreateBooleanColumn(targetRow.Table, targetRow.Table.Name, entityName, attributeName, classification, cubeModel)
        End If
        If cellValue IsNot Nothing Then
            ' Stores the underlying Boolean rather than the BooleanValue wrapper.
            targetRow.Cells.Add(column.Key, cellValue.Value)
        End If
        identity.IdentityKey2 = key
        If cellValue Is Nothing Then
            identity.Value = String.Empty
        Else
            ' Boolean.ToString records "True" or "False", which keeps these entries distinct from
            ' the empty value used when nothing was read.
            identity.Value = cellValue.Value.ToString()
        End If
        identity.Category = HiddenStrings.StringResources.GetString(17570)
        identity.TypeName = attributeName
        identity.Origin = HiddenStrings.StringResources.GetString(17588)
        If Not identityAndValueList.Contains(identity) Then
            identityAndValueList.Add(identity)
        End If
    End Sub

    ''' <summary>
    ''' Adds a new string column without checking for an existing one. Callers check the key first,
    ''' so under that key the column is created once per table.
    ''' </summary>
    Private Shared Function GetOrCreateStringColumn(targetTable As Table, attributeName As String, classification As ClassificationBase, cubeModel As Model) As Columns.StringColumn
        Dim columnIdentity As SemanticIdentity
        Dim column As Columns.StringColumn
        columnIdentity = Identities.GetFlatAttributeIdentityForType(attributeName, cubeModel)
        ' The column is added from the flat attribute identity for the attribute name. Its key is
        ' then used by callers for the cell.
        column = CType(targetTable.Columns.Add(columnIdentity, Columns.ColumnType.String), Columns.StringColumn)
        ' Tags the column with the classification's key.
        column.Classifications.Add(classification.Key)
        Return column
    End Function

    ''' <summary>
    ''' Boolean counterpart of GetOrCreateStringColumn, with the same add-then-tag steps. The column
    ''' identity comes from the attribute name.
    ''' </summary>
    Private Shared Function GetOrCreateBooleanColumn(targetTable As Table, tableName As String, entityName As String, attributeName As String, classification As ClassificationBase, cubeModel As Model) As Columns.BooleanColumn
        Dim columnIdentity As SemanticIdentity
        Dim column As Columns.BooleanColumn
        columnIdentity = Identities.GetFlatAttributeIdentityForType(attributeName, cubeModel)
        column = CType(targetTable.Columns.Add(columnIdentity, Columns.ColumnType.Boolean), Columns.BooleanColumn)
        column.Classifications.Add(classification.Key)
        Return column
    End Function
#End Region
End Class
End Namespace
