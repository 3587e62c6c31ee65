' Private helpers of IFCFlatLayer write values from a source row into a row of a flat table,
' adding a flat column the first time its key is missing and marking each new column with
' FlatAspect. CopyEntityAttributes picks string and boolean attributes by the source table's
' classifications and identities and hands each to CopyStringAttribute or CopyBooleanAttribute,
' which call the matching Add column function. CopyMaterialLayerInfo follows material layer
' references through the flat model and passes each layer's measure to AddMeasureValue with a unit
' chosen from the layer table's identity. CopyIntegerValue builds per-type or per-occurrence
' column keys depending on definedPerType, and IsFlagged tests one string cell of a row against
' two accepted values.
Option Strict On
Option Explicit On

Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Layers
Imports Belritro.simplebim.Developer.Core.DataCube.Metadata
Imports Belritro.simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.simplebim.Developer.Core.Progress
Imports Belritro.simplebim.Developer.Core.Units
Imports Belritro.simplebim.Developer.Core.Math

Namespace simplebim.Developer.Core.Modules.IFC4Layers

  Partial Public NotInheritable Class IFCFlatLayer
    Implements ILayerModule, IWithProgressReporting, IWithModuleConfiguration


#Region "Private Methods"

    ''' <summary>
    ''' Copies material layer information to a flat model.
    ''' </summary>
    Private Sub CopyMaterialLayerInfo(ByVal newFlatTable As Table, ByVal newFlatRow As Row, ByVal sourceTable As Table, ByVal sourceRow As Row, ByVal sourceClassificationName As String, ByVal definedPerType As Boolean, ByVal flatModel As Model)

      Dim labelText As String

      Dim labelCell As StringValue

      Dim layerSetList As ReferenceValueList

      Dim materialLayerRow As Row

      Dim measureCell As MeasureValue

      Dim measureUnit As UnitType

      Dim refValue As ReferenceValue


      Dim counter As Integer = 0

      ' Cleared before the loop, but the cell is only used after a branch assigns it, because a
      ' layer that matches no identity keeps measureUnit at None and is skipped.
      measureCell = Nothing

      Dim layerSetColumn = sourceTable.Columns.Item("")

      ' Without the layer set column in the source table there is nothing to follow, so the flat
      ' row is left unchanged.
      If layerSetColumn Is Nothing Then Exit Sub
      ' The cell must hold a ReferenceValueList. CType throws on any other type, and a cell
      ' without a value leaves the list as Nothing, which adds nothing to the flat row.
      layerSetList = CType(sourceRow.Cells.Item(layerSetColumn.Key).Value, ReferenceValueList)
      If layerSetList Is Nothing Then Exit Sub

      For Each refValue In layerSetList

        ' Each reference is resolved against the flat model, and references with no row there are
        ' skipped rather than ending the whole set.
        materialLayerRow = flatModel.Helper.GetTableRow(refValue)

        If materialLayerRow Is Nothing Then Continue For
        labelCell = materialLayerRow.Helper.GetStringValue("")

        ' A missing label cell does not skip the layer; only the label text passed on changes.
        If labelCell Is Nothing Then
          labelText = ""
        Else
          labelText = labelCell.Value
        End If

        ' Currently we infer the unit type from the identity, in later versions we will rather write the unit internal name
        measureUnit = UnitType.None

        ' The ElseIf chain stops at the first identity the layer table carries, so the order
        ' decides the unit. If that branch finds no measure value, the unit stays None and later
        ' identities are not tried. For example, a table that matches the first identity and has a
        ' measure value gives UnitType.Length.
        If materialLayerRow.Table.Identities.Contains("") Then

          measureCell = materialLayerRow.Helper.GetMeasureValue("")
          If measureCell IsNot Nothing Then _
            measureUnit = UnitType.Length

        ElseIf materialLayerRow.Table.Identities.Contains("") Then

          measureCell = materialLayerRow.Helper.GetMeasureValue("")
          If measureCell IsNot Nothing Then _
            measureUnit = UnitType.Area

        ElseIf materialLayerRow.Table.Identities.Contains("") Then

          measureCell = materialLayerRow.Helper.GetMeasureValue("")
          If measureCell IsNot Nothing Then _
            measureUnit = UnitType.Volume

        ElseIf materialLayerRow.Table.Identities.Contains("") Then

          measureCell = materialLayerRow.Helper.GetMeasureValue("")
          If measureCell IsNot Nothing Then _
            measureUnit = UnitType.Count

        ElseIf materialLayerRow.Table.Identities.Contains("") Then

          measureCell = materialLayerRow.Helper.GetMeasureValue("")
          If measureCell IsNot Nothing Then _
            measureUnit = UnitType.Mass

        ElseIf materialLayerRow.Table.Identities.Contains("") Then

          measureCell = materialLayerRow.Helper.GetMeasureValue("")
          If measureCell IsNot Nothing Then _
            measureUnit = UnitType.Time

        End If

        ' Layers whose table matched no identity, or matched one but had no measure value, are not
        ' written.
        If measureUnit = UnitType.None Then
          Continue For
        End If

        ' The unit's enum name, such as "Length" for UnitType.Length, goes in as the unit text
        ' beside the UnitType itself, together with the layer label and the source classification
        ' name.
        AddMeasureValue(newFlatTable,
            newFlatRow,
            sourceClassificationName,
            labelText,
            measureUnit.ToString,
            measureCell,
            measureUnit,
            definedPerType, flatModel)

      Next

    End Sub

    ''' <summary>
    ''' Copies an integer quantity to a flat row, creating the column when needed.
    ''' </summary>
    Private Sub CopyIntegerValue(ByVal flatTable As Table, ByVal flatRow As Row, ByVal quantitySetName As String, ByVal quantityName As String, ByVal unitName As String, ByVal value As IntegerValue, ByVal definedPerType As Boolean, ByVal flatModel As Model)

      Dim column As ColumnBase
      Dim sourceName As String
      Dim columnKey As String
      Dim identity As SemanticIdentity

      ' The source identity's name only feeds the identity of a newly created column, never the
      ' column key.
      sourceName = flatTable.Identities.SourceIdentity.Name
      If sourceName = "" Then
        sourceName = ""
      End If

      ' definedPerType chooses type-level or occurrence-level keys, so the same set and quantity
      ' names give separate columns in the two cases. The identity calls below must make the same
      ' choice.
      If definedPerType Then
        columnKey = Identities.GetFlatQuantityIdentityKeyForType(quantitySetName, quantityName)
      Else
        columnKey = Identities.GetFlatQuantityIdentityKey(quantitySetName, quantityName)
      End If

      ' A column is created only the first time its key is missing. Later rows with the same set
      ' and quantity reuse it, so its identity keeps the unit name of the first row that created
      ' it.
      If Not flatTable.Columns.Contains(columnKey) Then
        If definedPerType Then
          identity = Identities.GetFlatQuantityIdentityForType(sourceName, quantitySetName, quantityName, unitName, flatModel.Cube)
        Else
          identity = Identities.GetFlatQuantityIdentity(sourceName, quantitySetName, quantityName, unitName, flatModel.Cube)
        End If
        column = flatTable.Columns.Add(identity, ColumnType.Integer)
        FlatAspect(column)
      End If

      ' The column is looked up by key whether it was just added or already existed, so both paths
      ' write through the same lookup. The Nothing check skips the write when no column answers to
      ' the key.
      column = flatTable.Columns(columnKey)
      If column Is Nothing Then Exit Sub

      ' The cell is added under the column's own key rather than columnKey.
      flatRow.Cells.Add(column.Key, value)

    End Sub

    ''' <summary>
    ''' Copies the entity attributes of a source row to a flat row.
    ''' </summary>
    Private Sub CopyEntityAttributes(ByVal flatRow As Row, ByVal sourceRow As Row, ByVal flatModel As Model)

      ' These two attributes are copied for every source row; the rest depend on the source
      ' table's classifications or identities.
      CopyStringAttribute(flatRow, sourceRow, "", "", flatModel)
      CopyStringAttribute(flatRow, sourceRow, "", "", flatModel)

      ' Each check tests an inheritance hierarchy key, so the attribute is copied only for tables
      ' classified under that entity.
      If sourceRow.Table.Classifications.Contains(Classifications.GetInheritanceHierarchyKey("")) Then
        CopyStringAttribute(flatRow, sourceRow, "", "", flatModel)
      End If

      If sourceRow.Table.Classifications.Contains(Classifications.GetInheritanceHierarchyKey("")) Then
        CopyStringAttribute(flatRow, sourceRow, "", "", flatModel)
      End If

      ' Identity checks group attributes that are copied together: two booleans here, then two
      ' booleans and two strings below.
      If sourceRow.Table.Identities.Contains("") Then
        CopyBooleanAttribute(flatRow, sourceRow, "", "", flatModel)
        CopyBooleanAttribute(flatRow, sourceRow, "", "", flatModel)
      End If

      If sourceRow.Table.Identities.Contains("") Then
        CopyBooleanAttribute(flatRow, sourceRow, "", "", flatModel)
        CopyBooleanAttribute(flatRow, sourceRow, "", "", flatModel)
        CopyStringAttribute(flatRow, sourceRow, "", "", flatModel)
        CopyStringAttribute(flatRow, sourceRow, "", "", flatModel)
      End If

      If sourceRow.Table.Classifications.Contains(Classifications.GetInheritanceHierarchyKey("")) Then
        CopyStringAttribute(flatRow, sourceRow, "", "", flatModel)
        ' The source table's own name is used as the entity name, so the source key follows the
        ' row's actual table instead of a fixed entity.
        CopyStringAttribute(flatRow, sourceRow, sourceRow.Table.Name, "", flatModel)
      End If

    End Sub

    ''' <summary>
    ''' Copies a string attribute to a flat row, creating the column when needed.
    ''' </summary>
    Private Sub CopyStringAttribute(ByVal flatRow As Row, ByVal sourceRow As Row, ByVal entityName As String, ByVal attributeName As String, ByVal flatModel As Model)

      Dim value As String = String.Empty
      Dim column As ColumnBase = Nothing
      ' The flat key depends only on the attribute name, so the same attribute read from different
      ' entities lands in one flat column.
      Dim columnKey As String = Identities.GetFlatAttributeIdentityKeyForType(attributeName)

      ' The column is added even when the source lacks the value, so the flat table gains it for
      ' any row that reaches this call.
      If Not flatRow.Table.TryGetColumn(columnKey, column) Then
        column = AddFlatStringColumn(flatRow.Table, attributeName, flatModel)
      End If

      ' The source key combines the entity and attribute names. When TryGetString fails, no cell
      ' is added.
      If sourceRow.Helper.TryGetString(Identities.GetAttributeIdentityKey(entityName, attributeName), value) Then
        flatRow.Cells.Add(column.Key, New StringValue(value))
      End If

    End Sub

    ''' <summary>
    ''' Copies a boolean attribute to a flat row, creating the column when needed.
    ''' </summary>
    Private Sub CopyBooleanAttribute(ByVal flatRow As Row, ByVal sourceRow As Row, ByVal entityName As String, ByVal attributeName As String, ByVal flatModel As Model)

      Dim column As ColumnBase = Nothing
      Dim value As BooleanValue = Nothing
      Dim columnKey As String = Identities.GetFlatAttributeIdentityKeyForType(attributeName)

      ' As with strings, the column is keyed by attribute name alone and is created before the
      ' source value is checked.
      If Not flatRow.Table.TryGetColumn(columnKey, column) Then
        column = AddFlatBooleanColumn(flatRow.Table, flatRow.Table.Name, sourceRow.Table.Name, attributeName, flatModel)
      End If

      If sourceRow.Helper.TryGetBooleanValue(Identities.GetAttributeIdentityKey(entityName, attributeName), value) Then
        ' Unlike the string copy, which wraps the text in a new StringValue, this cell receives
        ' the inner Value of the BooleanValue.
        flatRow.Cells.Add(column.Key, value.Value)
      End If

    End Sub

    ''' <summary>
    ''' Tells whether the row holds one of the accepted flag values.
    ''' </summary>
    Private Function IsFlagged(ByVal row As Row) As Boolean

      Dim flagCell As StringValue

      flagCell = row.Helper.GetStringValue("")

      ' A row without the flag cell counts as not flagged.
      If flagCell Is Nothing Then
        Return False
      End If

      ' Upper-casing makes the match case-insensitive. Any text other than the two accepted values
      ' returns False.
      If flagCell.Value.ToUpper() = "" Or flagCell.Value.ToUpper() = "" Then
        Return True
      End If

      Return False

    End Function

    ''' <summary>
    ''' Adds a flat string attribute column to the table.
    ''' </summary>
    Private Function AddFlatStringColumn(ByVal flatTable As Table, ByVal attributeName As String, ByVal flatModel As Model) As StringColumn

      Dim identity As SemanticIdentity
      Dim column As StringColumn

      ' The identity is built from the attribute name alone, the same input CopyStringAttribute
      ' uses for its column key.
      identity = Identities.GetFlatAttributeIdentityForType(attributeName, flatModel.Cube)

      ' The cast relies on Columns.Add returning a StringColumn for ColumnType.String; any other
      ' column type would make CType throw.
      column = CType(flatTable.Columns.Add(identity, ColumnType.String), StringColumn)

      FlatAspect(column)

      Return column

    End Function

    ''' <summary>
    ''' Adds a flat boolean attribute column to the table.
    ''' </summary>
    Private Function AddFlatBooleanColumn(ByVal flatTable As Table, ByVal flatTableName As String, ByVal sourceTableName As String, ByVal attributeName As String, ByVal flatModel As Model) As BooleanColumn

      Dim identity As SemanticIdentity
      Dim column As BooleanColumn

      identity = Identities.GetFlatAttributeIdentityForType(attributeName, flatModel.Cube)

      ' The same cast rule holds here: Columns.Add must return a BooleanColumn for
      ' ColumnType.Boolean.
      column = CType(flatTable.Columns.Add(identity, ColumnType.Boolean), BooleanColumn)

      FlatAspect(column)

      Return column

    End Function

#End Region

  End Class

End Namespace
