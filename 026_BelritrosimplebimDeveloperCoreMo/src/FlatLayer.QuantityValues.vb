' Writes quantity values and boolean attributes from IFC data into flat columns of a layer table,
' creating each column the first time its key is missing. The quantity adders build a column key
' from the quantity set and property name, in a type or an instance form chosen by asType. On
' first use they build a semantic identity, add and classify the column, and then write the value
' into the given row. Boolean attributes are read from an object row and copied into its
' type-instance row under a key built from the attribute name alone. IsOpeningElement tests
' whether a row's predefined type is a hole or an opening token.
Imports Belritro.simplebim.Developer.Core.Application.Modules
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Layers
Imports Belritro.simplebim.Developer.Core.Libraries.DC
Imports Belritro.simplebim.Developer.Core.Libraries.IFC2x3
Imports Belritro.simplebim.Developer.Core.Progress
Imports Belritro.simplebim.Developer.Core.Units

''' <summary>
''' Flachschichter
''' </summary>
Partial Public NotInheritable Class FlatLayer
    Implements ILayerModule
    Implements IWithProgressReporting
    Implements IWithModuleConfiguration

    ''' <summary>
    ''' Only the path that creates a new column can set a unit override, so a column that already
    ''' exists keeps its current unit format.
    ''' </summary>
    Private Sub AddFlatQuantityMeasureValue(ByVal dcObjectIFCTypeInstance As table, ByVal dcDefinedByRow As row, ByVal ifcPropertyQset As String, ByVal ifcPropertyName As String, ByVal name As String, ByVal value As MeasureValue, ByVal unitType As UnitType, ByVal asType As Boolean, ByVal dcModel As model)

        '++ open the column with unit, then save the property value to cell and
        '++ in the case of override, change the unit format of column

        Dim layerColumn As ColumnBase
        Dim columnKey As String
        Dim sourceName As String
        Dim targetUnitDefinition As UnitDefinitionBase

        sourceName = dcObjectIFCTypeInstance.Identities.SourceIdentity.Name

        ' When the table comes from the constUODataSourceIdentity source,
        ' constUOTypeIdentityPrefix replaces the source name. The identity therefore gets that
        ' prefix instead of the data source name.
        If sourceName = constUODataSourceIdentity.Name Then
            sourceName = constUOTypeIdentityPrefix
        End If

        If asType Then columnKey = GetFlatQuantityIdentityKeyForType(ifcPropertyQset, ifcPropertyName) _
        Else columnKey = GetFlatQuantityIdentityKey(ifcPropertyQset, ifcPropertyName)

        ' Lookup is by key, so each quantity set and property pair makes at most one column per
        ' table, and later rows reuse it.
        If Not dcObjectIFCTypeInstance.Columns.Contains(columnKey) Then

            Dim FlatQuantityIdentity As SemanticIdentity

            If asType Then
                FlatQuantityIdentity = GetFlatQuantityIdentityForType(sourceName, ifcPropertyQset, ifcPropertyName, name, dcModel)
            Else
                FlatQuantityIdentity = GetFlatQuantityIdentity(sourceName, ifcPropertyQset, ifcPropertyName, name, dcModel)
            End If

            ' The column is created with the caller's unitType as its column type, and the
            ' override below casts it to MeasureValueColumn.
            layerColumn = dcObjectIFCTypeInstance.Columns.Add(FlatQuantityIdentity, unitType)
            Classify(layerColumn)

            targetUnitDefinition = Nothing

            ' An override is applied only when _unitsByType has a definition for this unit type
            ' and that definition is a different object from the model's own unit for the type. If
            ' no entry exists, the column keeps the model's unit.
            If _unitsByType.TryGetValue(unitType, targetUnitDefinition) Then

                If dcObjectIFCTypeInstance.Model.Units.GetUnit(targetUnitDefinition.UnitType) IsNot targetUnitDefinition Then

                    DirectCast(layerColumn, MeasureValueColumn).SetUnitOverride(targetUnitDefinition)

                End If

            End If

        End If

        ' The column is read back by key on both paths, so a new column and an existing one are
        ' handled the same way.
        layerColumn = dcObjectIFCTypeInstance.Columns(columnKey)

        ' If the key does not resolve, the value is skipped without an error.
        If layerColumn IsNot Nothing Then
            dcDefinedByRow.Cells.Add(layerColumn.Key, value)
        End If

    End Sub

    ''' <summary>
    ''' Follows the same steps as the measure version but adds an Integer column, with no unit
    ''' handling.
    ''' </summary>
    Private Sub AddFlatQuantityIntegerValue(ByVal dcObjectIFCTypeInstance As table, ByVal dcDefinedByRow As row, ByVal ifcPropertyQset As String, ByVal ifcPropertyName As String, ByVal name As String, ByVal value As IntegerValue, ByVal asType As Boolean, ByVal dcModel As model)

        Dim flatPropertiesIntegerColumnKey As String
        Dim flatPropertiesIntegerCol As ColumnBase
        Dim flatPropertiesIntegerIdentity As SemanticIdentity
        Dim sourceName As String

        sourceName = dcObjectIFCTypeInstance.Identities.SourceIdentity.Name

        '++ tohle je zhůvěřilé, ale momentálně netroufám provést refactoring
        If sourceName = constUODataSourceIdentity.Name Then
            sourceName = constUOTypeIdentityPrefix
        End If

        If asType Then
            flatPropertiesIntegerColumnKey = GetFlatQuantityIdentityKeyForType(ifcPropertyQset, ifcPropertyName)
        Else
            flatPropertiesIntegerColumnKey = GetFlatQuantityIdentityKey(ifcPropertyQset, ifcPropertyName)
        End If

        If Not dcObjectIFCTypeInstance.Columns.Contains(flatPropertiesIntegerColumnKey) Then

            If asType Then
                flatPropertiesIntegerIdentity = GetFlatQuantityIdentityForType(sourceName, ifcPropertyQset, ifcPropertyName, name, dcModel)
            Else
                flatPropertiesIntegerIdentity = GetFlatQuantityIdentity(sourceName, ifcPropertyQset, ifcPropertyName, name, dcModel)
            End If

            flatPropertiesIntegerCol = dcObjectIFCTypeInstance.Columns.Add(flatPropertiesIntegerIdentity, ColumnType.Integer)
            Classify(flatPropertiesIntegerCol)

        End If

        ' This lookup again covers both the newly added and the existing column.
        flatPropertiesIntegerCol = dcObjectIFCTypeInstance.Columns(flatPropertiesIntegerColumnKey)

        If flatPropertiesIntegerCol IsNot Nothing Then dcDefinedByRow.Cells.Add(flatPropertiesIntegerCol.Key, value)

    End Sub



    ''' <summary>
    ''' The value is read with the object-side key built from qSetName and attributeName. The target
    ''' key uses only attributeName, so attributes with the same name from different sets share one
    ''' column.
    ''' </summary>
    Private Sub CopyBooleanAttribute(ByVal dcObjectIFCTypeInstanceRow As row, ByVal dcObjectRow As row, ByVal qSetName As String, ByVal attributeName As String, ByVal dcModel As model)

        Dim dcObjectBoolean As BooleanValue = Nothing
        Dim dcObjectIFCTypeInstanceTable As table
        Dim layerColumn As BooleanColumn
        Dim attributeKey As String

        ' If the object row has no boolean under that key, the method does nothing and creates no
        ' column.
        If dcObjectRow.Helper.TryGetBooleanValue(GetAttributeIdentityKey(qSetName, attributeName), dcObjectBoolean) Then

            dcObjectIFCTypeInstanceTable = dcObjectIFCTypeInstanceRow.Table

            attributeKey = GetAttributeIdentityKeyForType(attributeName)

            If dcObjectIFCTypeInstanceTable.Columns.Contains(attributeKey) Then
                layerColumn = DirectCast(dcObjectIFCTypeInstanceTable.Columns(attributeKey), BooleanColumn)
            Else
                ' A missing column is created here, so the cell write below always has a column to
                ' use.
                layerColumn = AddFlatAttributeBooleanColumn(dcObjectIFCTypeInstanceTable, dcObjectIFCTypeInstanceTable.Name, dcObjectRow.Table.Name, attributeName, dcModel)
            End If

            ' Only the plain Value of the BooleanValue is stored in the type-instance row.
            dcObjectIFCTypeInstanceRow.Cells.Add(layerColumn.Key, dcObjectBoolean.Value)

        End If

    End Sub

    Private Function IsOpeningElement(ByVal dcElement As row) As Boolean

        Dim dcElementType As StringValue

        ' If the predefined type is missing, the value is Nothing and the function returns False.
        dcElementType = dcElement.Helper.GetStringValue(constNamePredefinedType)

        If dcElementType IsNot Nothing Then

            ' The value is upper-cased before it is compared with the two tokens.
            If dcElementType.Value.ToUpper = constTokenHole Or dcElementType.Value.ToUpper = constTokenOpening Then
                Return True
            End If

        End If

        Return False

    End Function


    Private Function AddFlatAttributeBooleanColumn(ByVal table As table, ByVal coPropertyTypeName As String, ByVal cpTypeName As String, ByVal propertyName As String, ByVal dcModel As model) As BooleanColumn

        Dim columnIdentity As SemanticIdentity
        Dim layerColumn As BooleanColumn

        ' The column identity depends only on propertyName and the model.
        columnIdentity = GetFlatAttributeIdentityForType(propertyName, dcModel)
        ' The new column is cast to BooleanColumn so callers can use its key directly.
        layerColumn = DirectCast(table.Columns.Add(columnIdentity, ColumnType.Boolean), BooleanColumn)
        Classify(layerColumn)

        Return layerColumn

    End Function

End Class
