' Shared helpers that add flattened IFC4 columns to a target table, copy cell values into flat
' columns, choose an identity source key and link referenced rows back to a flat row. The
' property, classification and material helpers each build an instance identity and a type
' identity from the library. They check the instance identity first against the source table t,
' and add a column to the target table tt only for the first of the two that t contains.
' CreateFlatColumn reuses or creates a flat column for a given column, then copies that column's
' value from one row into another. addLibraryReferencesToRow walks the references held in a type
' row's cell and appends the flat row's table and row keys to each referenced row.
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.Libraries

Namespace simplebim.Developer.Core.Modules.IFC4Layers

  Public Class FlattenHelper

    ''' <summary>
    ''' Picks the column type from an IFC type name. A name that matches none of the cases adds no
    ''' column, so the result of the Add calls is never used beyond this choice.
    ''' </summary>
    Friend Shared Sub AddPropertyColumn(t As Table, propIdentity As SemanticIdentity, name As String, unitType As Units.UnitType)

      Dim c As ColumnBase

      Select Case name
        Case "IFCSTATE"
          c = t.Columns.Add(propIdentity, ColumnType.LibraryReferenceColumn)
        Case "IFCINTEGER"
          c = t.Columns.Add(propIdentity, ColumnType.Integer)
        Case "IFCNORMALISEDRATIOMEASURE"
          ' unitType is used only here: a normalised ratio becomes a measure column in that unit,
          ' with Sum aggregation, where the other cases take a plain type.
          c = t.Columns.Add(propIdentity, unitType, AggregationType.Sum)
        Case "IFCLABEL"
          c = t.Columns.Add(propIdentity, ColumnType.String)
        Case "IFCREAL"
          c = t.Columns.Add(propIdentity, ColumnType.Double)
        Case "IFCBOOLEAN"
          c = t.Columns.Add(propIdentity, ColumnType.Boolean)
        Case "IFCDATETIME"
          c = t.Columns.Add(propIdentity, ColumnType.DateTime)
      End Select

    End Sub

    ''' <summary>
    ''' pEnumValue is passed to AddPropertyColumn as the type name, so it decides the column type;
    ''' for example, "IFCREAL" gives a Double column. The identity is looked up on t, but the column
    ''' is added to tt.
    ''' </summary>
    Friend Shared Sub AddFlatPropertySingleValueColumn(ByVal m As Model, ByVal t As Table, ByVal tt As Table, ByVal psetName As String, ByVal pName As String, ByVal propType As String, ByVal propValueType As String, ByVal pEnumValue As String, ByVal unitType As Units.UnitType)

      Dim propIdentity As SemanticIdentity = Libraries.IFC4.Identities.GetFlatPropertySingleValueIdentity(psetName, pName, propType, propValueType, pEnumValue, m.Cube)

      ' Exit Sub means the type identity is never built once the instance identity matches, so at
      ' most one column is added per call.
      If t.Columns.Contains(propIdentity.Key) Then
        FlattenHelper.AddPropertyColumn(tt, propIdentity, pEnumValue, unitType)
        Exit Sub
      End If

      Dim propTypeIdentity As SemanticIdentity = Libraries.IFC4.Identities.GetFlatPropertySingleValueIdentityForType(psetName, pName, propType, propValueType, pEnumValue, m.Cube)

      If t.Columns.Contains(propTypeIdentity.Key) Then
        FlattenHelper.AddPropertyColumn(tt, propTypeIdentity, pEnumValue, unitType)
      End If

    End Sub

    Friend Shared Sub AddFlatClassificationReferenceColumn(ByVal m As Model, ByVal t As Table, ByVal tt As Table, ByVal psetName As String, ByVal pName As String, ByVal propType As String, ByVal propValueType As String, ByVal source As String, ByVal referenceCode As String, ByVal edition As String)

      Dim referenceIdentity As SemanticIdentity = Libraries.IFC4.Identities.GetFlatClassificationReferenceIdentity(psetName, pName, propType, propValueType, source, edition, referenceCode, m.Cube)

      Dim referenceTypeIdentity As SemanticIdentity = Libraries.IFC4.Identities.GetFlatClassificationReferenceIdentityForType(psetName, pName, propType, propValueType, source, edition, referenceCode, m.Cube)

      Dim col As ColumnBase

      ' As with properties, an instance-level reference wins over a type-level one, and nothing is
      ' added when t has neither identity.
      If t.Columns.Contains(referenceIdentity.Key) Then
        col = tt.Columns.Add(referenceIdentity, ColumnType.LibraryReferenceColumn)
      ElseIf t.Columns.Contains(referenceTypeIdentity.Key) Then
        col = tt.Columns.Add(referenceTypeIdentity, ColumnType.LibraryReferenceColumn)
      End If

    End Sub


    Friend Shared Sub AddFlatMaterialColumn(ByVal m As Model, ByVal t As Table, ByVal tt As Table, ByVal name As String, ByVal category As String, ByVal locationSchema As String)

      Dim col As ColumnBase

      Dim materialIdentity As SemanticIdentity = Libraries.IFC4.Identities.GetFlatMaterialIdentity(name, category, locationSchema, m.Cube)

      Dim materialTypeIdentity As SemanticIdentity = Libraries.IFC4.Identities.GetFlatMaterialIdentityForType(name, category, locationSchema, m.Cube)

      If t.Columns.Contains(materialIdentity.Key) Then
        col = tt.Columns.Add(materialIdentity, ColumnType.LibraryReferenceColumn)
      ElseIf t.Columns.Contains(materialTypeIdentity.Key) Then
        col = tt.Columns.Add(materialTypeIdentity, ColumnType.LibraryReferenceColumn)
      End If

    End Sub


    ''' <summary>
    ''' The flat identity comes from the column and the IFC version. An existing flat column with
    ''' that key is reused, so repeated calls for the same column add no duplicates.
    ''' </summary>
    Friend Shared Sub CreateFlatColumn(ByVal t As Table, ByVal c As ColumnBase, ByVal flatRow As Row, ByVal flatTable As Table, ByVal typedTableRow As Row, ByVal sourceKey As IFC4.IfcVersion)

      Dim flatColumn As ColumnBase = Nothing

      Dim id As IdentityBase = Libraries.IFC4.Identities.GetFlatIdentity(c, sourceKey)

      If flatTable.Columns.Contains(id.Key) Then

        flatColumn = flatTable.Columns(id.Key)

      Else

        ' A new flat column keeps the source column's type and aggregation. MovementRange and
        ' ColorColumn leave flatColumn as Nothing, so no value is copied for them.
        Select Case c.ColumnType
          Case ColumnType.Double
            flatColumn = flatTable.Columns.Add(id, ColumnType.Double, c.AggregationType)
          Case ColumnType.Integer
            flatColumn = flatTable.Columns.Add(id, ColumnType.Integer, c.AggregationType)
          Case ColumnType.String
            flatColumn = flatTable.Columns.Add(id, ColumnType.String, c.AggregationType)
          Case ColumnType.Boolean
            flatColumn = flatTable.Columns.Add(id, ColumnType.Boolean, c.AggregationType)
          Case ColumnType.LibraryReferenceColumn
            flatColumn = flatTable.Columns.Add(id, ColumnType.LibraryReferenceColumn, c.AggregationType)
          Case ColumnType.ReferencedBy
            flatColumn = flatTable.Columns.Add(id, ColumnType.ReferencedBy, c.AggregationType)
          Case ColumnType.MovementRange
          Case ColumnType.MeasureColumnDouble
            ' A measure column takes its unit type from the source column, which the DirectCast
            ' requires to be a MeasureValueColumnBase.
            flatColumn = flatTable.Columns.Add(id, DirectCast(c, MeasureValueColumnBase).UnitType, c.AggregationType)
          Case ColumnType.ColorColumn
          Case ColumnType.DateTime
            flatColumn = flatTable.Columns.Add(id, ColumnType.DateTime, c.AggregationType)
        End Select

      End If

      ' The cell is read from flatRow by the source column's key, but written to typedTableRow by
      ' the flat column's key.
      Dim flatCell As Cell = flatRow.Cells(c.Key)

      ' Only cells with Ok status are copied, and only when a flat column exists for the type.
      If flatCell.Status = CellStatus.Ok AndAlso flatColumn IsNot Nothing Then

        typedTableRow.Cells.Add(flatColumn.Key, flatCell.Value)

      End If

    End Sub

    ''' <summary>
    ''' Prefers an identity from the BSI identification source, then one from the Belritro source,
    ''' and returns Nothing when the column has neither. Every identity must be a SemanticIdentity,
    ''' or DirectCast throws InvalidCastException.
    ''' </summary>
    Friend Shared Function getSourceKey(ByVal c As ColumnBase, ByVal m As Model) As String

      For Each i As IdentityBase In c.Identities

        If DirectCast(i, SemanticIdentity).Source.SourceKey = Libraries.DC.Identities.GetBsiIdentificationSource(m.Cube).SourceKey Then
          ' Returns the identity's own SourceKey, although the match is made on the key of its
          ' Source.
          Return i.SourceKey
        End If

      Next

      For Each i As IdentityBase In c.Identities

        If DirectCast(i, SemanticIdentity).Source.SourceKey = Libraries.DC.Identities.GetBelritroIdenitificationSource(m).SourceKey Then
          Return i.SourceKey
        End If

      Next

      Return Nothing

    End Function

    ''' <summary>
    ''' The propIdentity column on typeTable holds the references to follow. The method exits
    ''' quietly when that column or the row's reference list is Nothing.
    ''' </summary>
    Friend Shared Sub addLibraryReferencesToRow(ByRef typeTable As Table, ByRef typeRow As Row, ByRef flatTable As Table, ByRef flatRow As Row, ByRef flatModel As Model, ByRef psetIdentity As Identification.SemanticIdentity, ByRef propIdentity As Identification.SemanticIdentity)

      Dim flatColumn As ColumnBase = DirectCast(typeTable.Columns(propIdentity.Key), ReferencedByColumn)

      If flatColumn Is Nothing Then
        Exit Sub

      End If

      Dim enumList As ReferenceValueList = DirectCast(typeRow.Cells(flatColumn.Key).Value, ReferenceValueList)

      If enumList Is Nothing Then
        Exit Sub

      End If

      ' Each reference is resolved to a row through the model helper. The loop skips a reference
      ' that resolves to no row, and a row whose table has no psetIdentity column.
      For Each t As ReferenceValue In enumList

        Dim typeReferenceRow As Row = flatModel.Helper.GetTableRow(t)

        If typeReferenceRow Is Nothing Then
          Continue For

        End If

        Dim typedReferenceColumn As ColumnBase = typeReferenceRow.Table.Columns(psetIdentity.Key)

        If typedReferenceColumn Is Nothing Then
          Continue For

        End If

        Dim typedReferenceCell As Cell = typeReferenceRow.Cells.Item(typedReferenceColumn.Key)
        Dim referenceCellList As ReferenceValueList = DirectCast(typedReferenceCell.Value, ReferenceValueList)

        ' A Nothing cell value starts a new list, so the first link can still be recorded.
        If referenceCellList Is Nothing Then
          referenceCellList = New ReferenceValueList()

        End If

        ' Adds the flat table and row keys, so that the referenced row points back at flatRow.
        referenceCellList.Add(flatTable.Key, flatRow.Key)

        ' Writes the list back into the cell. This is needed when the list was just created,
        ' because a new list is not yet held by the cell.
        typeReferenceRow.Cells.Add(typedReferenceColumn.Key, referenceCellList)

      Next

    End Sub

  End Class
End Namespace
