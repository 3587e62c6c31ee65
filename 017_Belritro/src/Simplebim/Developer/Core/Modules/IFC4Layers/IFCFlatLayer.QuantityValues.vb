' Part of IFCFlatLayer that copies IFC quantity and attribute data from source rows into columns
' of a flat table. FlattenIfcQuantityValues walks the quantity references of a source row and
' resolves each one to its quantity row. It then picks the measure column from the quantity
' table's identity and passes the result to AddMeasureValue. AddIntegerQuantityValue and
' AddStringAttribute follow one pattern: build a column key, add the column to the target table
' the first time it is needed, then add a cell to the target row. Later rows reuse a column
' created for an earlier row.
Imports Belritro.Simplebim.Developer.Core.Libraries
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Core.Units

Namespace Simplebim.Developer.Core.Modules.IFC4Layers
    Partial Public NotInheritable Class IFCFlatLayer

#Region " ==== FLATTENING (TABLES, ATTRIBUTES, PROPERTIES) ================================================================================================================="



        ''' <summary>
        ''' Flattens the quantities referenced by the source row into measure columns of 'targetFlatTable'.
        ''' </summary>
        Private Sub FlattenIfcQuantityValues(targetFlatTable As Table, targetRow As Row, sourceTable As Table, sourceRow As Row, language As String, includeHierarchy As Boolean, model As Model)
            Dim quantityList As ReferenceValueList = Nothing
            Dim quantitiesColumn As ColumnBase = Nothing
            Dim quantityRow As Row = Nothing
            Dim nameValue As StringValue = Nothing
            Dim quantityName As String = Nothing
            Dim value As MeasureValue = Nothing
            Dim unit As UnitType = Nothing

            ' A source table without a quantities column contributes nothing, so the method
            ' returns before reading any cell.
            quantitiesColumn = sourceTable.Columns(Key.Column.Quantities)
            If quantitiesColumn Is Nothing Then Return
            ' The quantities cell is expected to hold a list of references to quantity rows in
            ' other tables of the model.
            quantityList = CType(sourceRow.Cells(quantitiesColumn.Key).Value, ReferenceValueList)

            For Each quantityReference As ReferenceValue In quantityList
                ' A reference that does not resolve to a row is skipped rather than treated as an
                ' error.
                quantityRow = model.Helper.GetTableRow(quantityReference)
                If quantityRow Is Nothing Then Continue For

                ' A quantity row without a name still gets a column, under the shared
                ' unnamed-quantity name, so several unnamed quantities land in the same column.
                nameValue = quantityRow.Helper.GetStringValue(Key.Column.Name)
                If nameValue IsNot Nothing Then
                    quantityName = nameValue.Value
                Else
                    quantityName = Key.Value.UnnamedQuantity
                End If

                ' value and unit are declared outside the loop, so unit is reset on each pass. It
                ' acts as the gate: if no branch below matches, value may still hold the previous
                ' quantity's measure, but unit stays None and nothing is written.
                unit = UnitType.None

                ' The first matching identity wins, so branch order matters for a table that
                ' carries more than one quantity identity. For example, a row of an
                ' IfcQuantityArea table with a non-null AreaValue sets unit to Area.
                If quantityRow.Table.Identities.Contains(Key.Table.IfcQuantityLength) Then
                    value = quantityRow.Helper.GetMeasureValue(Key.Column.LengthValue)
                    If value IsNot Nothing Then unit = UnitType.Length

                ElseIf quantityRow.Table.Identities.Contains(Key.Table.IfcQuantityArea) Then
                    value = quantityRow.Helper.GetMeasureValue(Key.Column.AreaValue)
                    If value IsNot Nothing Then unit = UnitType.Area

                ElseIf quantityRow.Table.Identities.Contains(Key.Table.IfcQuantityVolume) Then
                    value = quantityRow.Helper.GetMeasureValue(Key.Column.VolumeValue)
                    If value IsNot Nothing Then unit = UnitType.Volume

                ElseIf quantityRow.Table.Identities.Contains(Key.Table.IfcQuantityCount) Then
                    value = quantityRow.Helper.GetMeasureValue(Key.Column.CountValue)
                    If value IsNot Nothing Then unit = UnitType.Count

                ElseIf quantityRow.Table.Identities.Contains(Key.Table.IfcQuantityWeight) Then
                    value = quantityRow.Helper.GetMeasureValue(Key.Column.WeightValue)
                    If value IsNot Nothing Then unit = UnitType.Mass

                ElseIf quantityRow.Table.Identities.Contains(Key.Table.IfcQuantityTime) Then
                    value = quantityRow.Helper.GetMeasureValue(Key.Column.TimeValue)
                    If value IsNot Nothing Then unit = UnitType.Time

                End If

                ' The unit's string form serves as the unit name for the column. An area quantity
                ' therefore produces the name "Area".
                If unit <> UnitType.None Then
                    Me.AddMeasureValue(targetFlatTable, targetRow, language, quantityName, unit.ToString(), value, unit, includeHierarchy, model)
                End If
            Next
        End Sub


#End Region

#Region " ==== CELL EXTRACTION OF FLATTENED FORMAT ========================================================================================================================"

        ''' <summary>
        ''' Adds an integer quantity column to 'targetFlatTable' when missing and sets the value of 'targetRow'.
        ''' </summary>
        Private Sub AddIntegerQuantityValue(targetFlatTable As Table, targetRow As Row, quantitySetName As String, quantityName As String, unitName As String, value As IntegerValue, includeHierarchy As Boolean, model As Model)
            Dim targetKey As String = Nothing
            Dim targetIdentity As SemanticIdentity = Nothing
            Dim sourceName As String = Nothing
            Dim targetColumn As ColumnBase

            ' The source identity name goes into the new column's identity, with one specific
            ' source name replaced by another.
            sourceName = targetFlatTable.Identities.SourceIdentity.Name
            If sourceName = Key.Value.SourceToReplace Then
                sourceName = Key.Value.ReplacementSource
            End If

            ' The key and the identity must come from the same variant (ForType or plain).
            ' Otherwise the lookup after the Add would not find the column that was just created.
            If includeHierarchy Then
                targetKey = Identities.GetFlatQuantityIdentityKeyForType(quantitySetName, quantityName)
            Else
                targetKey = Identities.GetFlatQuantityIdentityKey(quantitySetName, quantityName)
            End If

            If Not targetFlatTable.Columns.Contains(targetKey) Then
                If includeHierarchy Then
                    targetIdentity = Identities.GetFlatQuantityIdentityForType(sourceName, quantitySetName, quantityName, unitName, model.Cube)
                Else
                    targetIdentity = Identities.GetFlatQuantityIdentity(sourceName, quantitySetName, quantityName, unitName, model.Cube)
                End If
                targetColumn = targetFlatTable.Columns.Add(targetIdentity, ColumnType.Integer)
                FlatAspect(targetColumn)
            End If

            ' The column is looked up again by key in both cases, whether it was just added or
            ' already existed. If the key still does not match, the value is dropped.
            targetColumn = targetFlatTable.Columns(targetKey)
            If targetColumn Is Nothing Then Return

            targetRow.Cells.Add(targetColumn.Key, value)
        End Sub

        ''' <summary>
        ''' Copies a string attribute of 'sourceRow' to a flat attribute column of 'targetRow'.
        ''' </summary>
        Private Sub AddStringAttribute(targetRow As Row, sourceRow As Row, entityName As String, attributeName As String, model As Model)
            Dim attributeValue As String = String.Empty
            Dim targetColumn As ColumnBase = Nothing

            ' Attribute columns always use the ForType key variant, unlike quantities, which
            ' depend on includeHierarchy.
            Dim targetKey As String = Identities.GetFlatAttributeIdentityKeyForType(attributeName)
            ' The column is created even when the source row turns out to have no value. This way
            ' every row of the table shares the same attribute columns.
            If Not targetRow.Table.TryGetColumn(targetKey, targetColumn) Then
                targetColumn = AddFlatStringColumn(targetRow.Table, attributeName, model)
            End If

            ' The attribute is read through its entity-qualified key, while the target column uses
            ' only the attribute name. A cell is added only when the source row has the string.
            If sourceRow.Helper.TryGetString(Identities.GetAttributeIdentityKey(entityName, attributeName), attributeValue) Then
                ' The cast assumes that any existing column under this key, and any column
                ' returned by AddFlatStringColumn, is a StringColumn.
                targetRow.Cells.Add(DirectCast(targetColumn, StringColumn).Key, New StringValue(attributeValue))
            End If
        End Sub


#End Region

    End Class
End Namespace
