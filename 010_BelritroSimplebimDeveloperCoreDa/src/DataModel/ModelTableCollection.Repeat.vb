' Holds the tables of one model in a dictionary keyed by integer table key, plus a registry of
' columns keyed by column key, and rebuilds them from a serialized stream in four phases.
' InitialLoad creates a table and reads its identities and classifications. LoadDefinitions then
' adds its columns, LoadRows its rows and LoadValues its cells. Each phase looks up objects that
' the earlier one created or mapped, so they must run in that order. When idMapping is set, keys
' read from the stream are translated through the cube's mappings, fresh keys are assigned and the
' old-to-new pairs are recorded; otherwise the stream keys are reused. All public Add overloads
' funnel into Create, conversions swap a table in place under the same key, and almost every
' member guards against use after disposal.
Imports Belritro.simplebim.Developer.Core.Units
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns

Namespace DataModel

''' <summary>
''' The collection does not own the model; it only links back to it through the model's identity
''' registry, cube and model views, which Create and CopyTable update alongside the local
''' dictionary.
''' </summary>
Public NotInheritable Class ModelTableCollection
  Implements IEnumerable(Of Table)
#Region "Fields"

  'Eltern-Model
  Private _model               As Model

  'Die vorhandenen Tabellen
  Private _tables              As Dictionary(Of Integer, Table)

  'Die verfügbaren Spalten
  Private _columns             As Dictionary(Of Integer, ColumnBase)

  'Ist True, sobald die Entladung des Objekts (Entfernung aus dem Arbeitsspeicher) begonnen hat
  Private _isDisposed          As Boolean

#End Region ' Fields

#Region "Constructors"

  ' Konstruktor
  Friend Sub New(parentModel As Model)
    ' Both dictionaries start empty. Tables enter only through Create and CopyTable, and columns
    ' only through the Friend column helpers further down.
    Me._model = parentModel
    Me._tables = New Dictionary(Of Integer, Table)
    Me._columns = New Dictionary(Of Integer, ColumnBase)
  End Sub

#End Region ' Constructors

#Region "Loading"

  '   Liest eine Tabelle (Identity, Identities, Klassifizierungen) ein
  Friend Sub InitialLoad(section As Serialization.StreamSectionReader, idMapping As Boolean, tableTypes As Dictionary(Of Integer, TableType))
    ' The stream layout read here is: table key, table identity key, AllowReferencedBy flag,
    ' identity count and keys, classification count and keys, then a presence flag followed by an
    ' optional appearance string. The reads must keep exactly this order to stay aligned with the
    ' stream.
    Dim classificationCount As Integer
    Dim classificationKey As Integer
    Dim idx As Integer
    Dim identityCount As Integer
    Dim identityKey As Integer
    Dim currentCube As Cube
    Dim tableIdentityKey As Integer
    Dim newTable As Table = Nothing

    currentCube = Me._model.Cube
    Dim tableKey As Integer = section.ReadInt32()
    Dim tableKind As TableType
    ' A table key missing from tableTypes falls back to FullAccess, so an empty dictionary loads
    ' every table as FullAccess.
    If Not tableTypes.TryGetValue(tableKey, tableKind) Then
      tableKind = TableType.FullAccess
    End If
    tableIdentityKey = section.ReadInt32()

    ' The identity key must be translated before the table is created, because Create looks the
    ' identity up in the cube by this value.
    If idMapping Then
      tableIdentityKey = currentCube.MapIdentityKeyValue(tableIdentityKey)
    End If

    ' With mapping, the overloads used here pass -1 as table key, so the new table does not get
    ' the stream's key. The mapping from stream key to actual key is recorded so that
    ' LoadDefinitions can resolve it through MapTableKeyValue. If the identity already belongs to
    ' a table, Create returns that existing table and the mapping points at it.
    If idMapping Then
      newTable = Nothing
      Select Case tableKind
        Case TableType.FullAccess
          ' The integer overload wraps the value in an IdentityKey and resolves it through the
          ' cube before reaching Create.
          newTable = Me.Add(tableIdentityKey)
        Case TableType.MemoryStream
          newTable = Me.AddMemoryStream(tableIdentityKey)
      End Select
      currentCube.AddTableKeyMapping(tableKey, newTable.GetKeyValue())
    Else
      ' Without mapping, the private overloads pass the stream's table key through to the table
      ' constructor. A mapping is still recorded, so later lookups by stream key behave the same
      ' in both modes.
      Select Case tableKind
        Case TableType.FullAccess
          newTable = Me.Add(tableIdentityKey, tableKey, -1)
        Case TableType.MemoryStream
          newTable = Me.AddMemoryStream(tableIdentityKey, tableKey, -1)
      End Select
      currentCube.AddTableKeyMapping(tableKey, newTable.GetKeyValue())
    End If

    newTable.AllowReferencedBy = section.ReadBoolean()

    'Identities der Tabelle:
    identityCount = section.ReadInt32()
    ' A For loop from 1 to a count of zero or below runs no iterations, so an empty list consumes
    ' only the count itself.
    For idx = 1 To identityCount
      identityKey = section.ReadInt32()

      If idMapping Then
        identityKey = currentCube.MapIdentityKeyValue(identityKey)
      End If

      newTable.Identities.AddKeyValue(identityKey)
    Next idx

    'Klassifizierungen der Tabelle:
    classificationCount = section.ReadInt32()
    For idx = 1 To classificationCount
      classificationKey = section.ReadInt32()

      If idMapping Then
        classificationKey = currentCube.MapClassificationKeyValue(classificationKey)
      End If

      newTable.Classifications.AddKeyValue(classificationKey)
    Next idx

    ' The appearance string is only present in the stream when the preceding flag is True; reading
    ' it unconditionally would shift every later read.
    If section.ReadBoolean() Then
      newTable.SetAppearance3DOverride(section.ReadString())
    End If
  End Sub

  '   Liest die Spalten einer Tabelle ein
  Friend Sub LoadDefinitions(section As Serialization.StreamSectionReader, idMapping As Boolean)
    ' For each column, the stream holds a column key, a column identity key and a kind byte. A
    ' block specific to the kind follows, then identity and classification lists. The table must
    ' already exist from InitialLoad, because its key is resolved through the mapping recorded
    ' there.
    Dim column As ColumnBase = Nothing
    Dim currentCube As Cube = Me._model.Cube

    Dim tableKey As Integer = section.ReadInt32()
    If idMapping Then
      tableKey = currentCube.MapTableKeyValue(tableKey)
    End If
    ' The Friend integer indexer returns Nothing for an unknown key instead of throwing.
    Dim curTable As Table = CType(Me(tableKey), Table)

    'Columns einlesen:
    Dim columnCount As Integer = section.ReadInt32()
    ' The read column count presizes the table's column storage before the columns are added one
    ' by one.
    curTable.SetInitialColumnCapacity(columnCount)

    For columnIndex As Integer = 1 To columnCount
      Dim colKey As Integer = section.ReadInt32()
      Dim columnIdentityKey As Integer = section.ReadInt32()

      If idMapping Then
        columnIdentityKey = currentCube.MapIdentityKeyValue(columnIdentityKey)
      End If

      ' The column identity must already be in the cube; identities are resolved by key here and
      ' never created.
      Dim columnIdentity As Identification.IdentityBase = CType(currentCube.Identities(columnIdentityKey), Identification.IdentityBase)

      ' The kind byte selects which block layout follows. Every handled kind begins with
      ' ReadBlockStart before its own fields.
      Dim columnKind As Byte = section.ReadByte()
      Select Case columnKind
        Case 21
          section.ReadBlockStart()
          ' In this block the column type comes before the aggregation type; the measure block
          ' below reads the aggregation type first and the unit type second.
          Dim colType As ColumnType = CType(section.ReadInt32(), ColumnType)
          Dim aggrType As AggregationType = CType(section.ReadInt32(), AggregationType)

          ' With mapping, the column receives a fresh key and the pair from stream key to new key
          ' is stored, so LoadValues can translate cell column keys through MapColumnKeyValue.
          ' Without mapping, the stream key is passed to Columns.Add.
          If idMapping Then
            column = CType(curTable.Columns.Add(columnIdentity, colType, aggrType), ColumnBase)
            currentCube.AddColumnKeyMapping(colKey, column.GetKeyValue())
          Else
            column = CType(curTable.Columns.Add(columnIdentity, colType, aggrType, colKey), ColumnBase)
          End If

        Case 22
          section.ReadBlockStart()
          Dim aggrType As AggregationType = CType(section.ReadInt32(), AggregationType)
          Dim measureUnitType As UnitType = CType(section.ReadInt32(), UnitType)

          If idMapping Then
            column = CType(curTable.Columns.Add(columnIdentity, measureUnitType, aggrType), ColumnBase)
            currentCube.AddColumnKeyMapping(colKey, column.GetKeyValue())
          Else
            column = CType(curTable.Columns.Add(columnIdentity, measureUnitType, aggrType, colKey), ColumnBase)
          End If

          '  unit override
          Dim unitName As String = section.ReadString()
          If Not String.IsNullOrEmpty(unitName) Then
            Dim unitDefinition As UnitDefinitionBase = Nothing

            ' For UnitType.Other the name itself becomes the unit definition; for the unit types
            ' in the final branch it is resolved through Application.UnitUtility.
            If measureUnitType = UnitType.Other Then
              unitDefinition = New OtherUnit(unitName)
            ElseIf measureUnitType = UnitType.SoundPressure Then
              If unitName = "" Then
                unitDefinition = New SoundPressureUnit(SoundPressureUnitName.Decibel)
              End If
            Else
              unitDefinition = CType(Application.UnitUtility.GetUnitDefinition(unitName), UnitDefinitionBase)
            End If

            ' If the resolved unit belongs to a different unit type than the column was created
            ' with, the column's unit type is switched first, so the override always matches the
            ' column's type.
            If unitDefinition IsNot Nothing Then
              Dim mvcolumn As MeasureValueColumnBase = CType(column, MeasureValueColumnBase)
              If mvcolumn.UnitType <> unitDefinition.UnitType Then
                mvcolumn.SetUnitType(unitDefinition.UnitType)
              End If

              mvcolumn.SetUnitOverride(unitDefinition)
            End If
          End If

        Case 23
          section.ReadBlockStart()
          ' The referenced-by subtype decides which keys follow: a table identity alone, a table
          ' identity plus a column identity, or a table classification plus a column identity. A
          ' subtype outside these three adds no column.
          Dim rbcType As ReferencedByColumnType = CType(section.ReadInt32(), ReferencedByColumnType)
          Dim tableIdentityKey As Integer
          Dim refColumnIdentityKey As Integer

          Select Case rbcType
            Case ReferencedByColumnType.TableIdentityAnyColumn
              tableIdentityKey = section.ReadInt32()

              ' Every key read in this block goes through the same identity or classification
              ' mapping as the column's own identity, so the referenced targets resolve in the
              ' current cube.
              If idMapping Then
                tableIdentityKey = currentCube.MapIdentityKeyValue(tableIdentityKey)
              End If

              Dim tableIdentity As Identification.IdentityBase = CType(currentCube.Identities(tableIdentityKey), Identification.IdentityBase)

              If idMapping Then
                column = CType(curTable.Columns.Add(columnIdentity, tableIdentity), ColumnBase)
                currentCube.AddColumnKeyMapping(colKey, column.GetKeyValue())
              Else
                column = CType(curTable.Columns.Add(columnIdentity, tableIdentity, colKey), ColumnBase)
              End If

            Case ReferencedByColumnType.TableIdentityColumnIdentity
              tableIdentityKey = section.ReadInt32()
              refColumnIdentityKey = section.ReadInt32()

              If idMapping Then
                tableIdentityKey = currentCube.MapIdentityKeyValue(tableIdentityKey)
                refColumnIdentityKey = currentCube.MapIdentityKeyValue(refColumnIdentityKey)
              End If

              Dim tableIdentity As Identification.IdentityBase = CType(currentCube.Identities(tableIdentityKey), Identification.IdentityBase)
              Dim refColumnIdentity As Identification.IdentityBase = CType(currentCube.Identities(refColumnIdentityKey), Identification.IdentityBase)

              If idMapping Then
                column = CType(curTable.Columns.Add(columnIdentity, tableIdentity, refColumnIdentity), ColumnBase)
                currentCube.AddColumnKeyMapping(colKey, column.GetKeyValue())
              Else
                column = CType(curTable.Columns.Add(columnIdentity, tableIdentity, refColumnIdentity, colKey), ColumnBase)
              End If

            Case ReferencedByColumnType.TableClassificationColumnIdentity
              Dim tableClassificationKey As Integer = section.ReadInt32()
              refColumnIdentityKey = section.ReadInt32()

              If idMapping Then
                tableClassificationKey = currentCube.MapClassificationKeyValue(tableClassificationKey)
                refColumnIdentityKey = currentCube.MapIdentityKeyValue(refColumnIdentityKey)
              End If

              Dim tableClassification As Identification.ClassificationBase = CType(currentCube.Classifications(tableClassificationKey), Identification.ClassificationBase)
              Dim refColumnIdentity As Identification.IdentityBase = CType(currentCube.Identities(refColumnIdentityKey), Identification.IdentityBase)

              If idMapping Then
                column = CType(curTable.Columns.Add(columnIdentity, tableClassification, refColumnIdentity), ColumnBase)
                currentCube.AddColumnKeyMapping(colKey, column.GetKeyValue())
              Else
                column = CType(curTable.Columns.Add(columnIdentity, tableClassification, refColumnIdentity, colKey), ColumnBase)
              End If
          End Select

        Case Else
          section.ReportError("" & columnKind.ToString())
      End Select

      ' The identity and classification lists of the column follow the kind-specific block and are
      ' mapped in the same way as the table's lists in InitialLoad.
      If column IsNot Nothing Then
        'Identities der Spalte:
        Dim identityCount As Integer = section.ReadInt32()
        Dim identity As Integer
        For identityIndex As Integer = 1 To identityCount
          identity = section.ReadInt32()

          If idMapping Then
            identity = currentCube.MapIdentityKeyValue(identity)
          End If

          column.Identities.AddKeyValue(identity)
        Next

        'Klassifizierungen der Spalte:
        Dim classificationCount As Integer = section.ReadInt32()
        Dim cl As Integer
        For classificationIndex As Integer = 1 To classificationCount
          cl = section.ReadInt32()

          If idMapping Then
            cl = currentCube.MapClassificationKeyValue(cl)
          End If

          column.Classifications.AddKeyValue(cl)
        Next
      End If
    Next
  End Sub

  '   Liest die Zeilen einer Tabelle ein
  Friend Sub LoadRows(section As Serialization.StreamSectionReader, idMapping As Boolean, currentTable As Table, tableKeyValue As Integer)
    ' Each row record holds a row key, an appearance flag with an optional string, and a geometry
    ' flag with an optional count and geometry keys. Only FullAccessTable gets its row capacity
    ' preset from the count.
    Dim currentCube As Cube = Me._model.Cube

    'Rows einlesen:
    Dim rowCount As Integer = section.ReadInt32()

    If TypeOf currentTable Is FullAccessTable Then
      CType(currentTable, FullAccessTable).SetInitialRowCapacity(rowCount)
    End If

    Dim curRow As Row
    Dim rowKey As Integer
    Dim geometryCount As Integer
    Dim geometryKey As Integer

    For rowIndex As Integer = 1 To rowCount
      rowKey = section.ReadInt32()

      ' With mapping, the row gets a new key, and the row object is stored under the pair of
      ' tableKeyValue and stream row key. LoadValues looks rows up by the same pair, so the caller
      ' must pass the same tableKeyValue to both methods.
      If idMapping Then
        curRow = CType(currentTable.Rows.Add(), Row)
        currentCube.AddRowKeyMapping(tableKeyValue, rowKey, curRow)
      Else
        ' Without mapping, the row is created directly under the stream's row key.
        curRow = CType(currentTable.Rows.AddUnsafe(rowKey), Row)
      End If

      If section.ReadBoolean() Then
        curRow.SetAppearance3DOverride(section.ReadString())
      End If

      ' The geometry list is optional; when its flag is False, no count is present in the stream.
      If section.ReadBoolean() Then
        geometryCount = section.ReadInt32()
        For geometryIndex As Integer = 1 To geometryCount
          geometryKey = section.ReadInt32()

          If idMapping Then
            geometryKey = currentCube.MapGeometryKeyValue(geometryKey)
          End If

          curRow.ReferenceGeometry.AddKeyValue(geometryKey)
        Next
      End If
    Next
  End Sub

  '   Liest die Zellwerte einer Tabelle ein
  Friend Sub LoadValues(section As Serialization.StreamSectionReader, idMapping As Boolean, localIdMapping As Boolean,
                        loadFailureValues As Boolean, currentTable As Table, tableKeyValue As Integer)

    ' Each row record holds a row key and a cell count; each cell holds a column key, a value
    ' string and a status integer. Rows must already exist from LoadRows, either under their
    ' original key or through the row mapping.
    Dim cellCount As Integer
    Dim status As CellStatus
    Dim value As String
    Dim columnKeyValue As Integer
    Dim curRow As Row = Nothing
    Dim currentCube As Cube = Me._model.Cube
    Dim currentCell As Cell

    Dim rowCount As Integer = section.ReadInt32()

    For rowIndex As Integer = 1 To rowCount
      Dim rowKeyValue As Integer = section.ReadInt32()

      If idMapping Then
        ' A row that was never mapped still has its cells in the stream. Each one is read and
        ' discarded as three fields, so the position stays aligned for the next row record.
        If Not currentCube.TryGetMappedRow(tableKeyValue, rowKeyValue, curRow) Then
          '  Zeile nicht vorhanden: Werte überspringen
          cellCount = section.ReadInt32()
          For cellIndex As Integer = 1 To cellCount
            section.ReadInt32()
            section.ReadString()
            section.ReadInt32()
          Next
          Continue For
        End If
      Else
        ' Without mapping, the row is fetched straight from the table by its stream key.
        curRow = CType(currentTable.Rows(rowKeyValue), Row)
      End If

      cellCount = section.ReadInt32()
      For cellIndex As Integer = 1 To cellCount
        columnKeyValue = section.ReadInt32()

        ' Column keys are translated through the mapping that LoadDefinitions recorded, so the
        ' columns must be loaded before the values.
        If idMapping Then
          columnKeyValue = currentCube.MapColumnKeyValue(columnKeyValue)
        End If

        value = section.ReadString()
        status = CType(section.ReadInt32(), CellStatus)

        ' Only available cells go through Cells.LoadValue, which receives the section and the
        ' mapping flags along with the string. Every other status is stored as its status with the
        ' raw string through AddValue.
        If status = CellStatus.Available Then
          currentCell = CType(curRow.Cells.LoadValue(section, columnKeyValue, idMapping, localIdMapping, loadFailureValues, value), Cell)
        Else
          currentCell = CType(curRow.Cells.AddValue(columnKeyValue, status, value), Cell)
        End If
      Next
    Next
  End Sub

#End Region ' Loading

#Region "Properties"

  '   Parent Model
  Public ReadOnly Property Model() As Model
    Get
      ' The disposed check runs before the field is read, so callers get ObjectDisposedException
      ' rather than a Nothing model after Dispose.
      Me.CheckDisposed()
      Return Me._model
    End Get
  End Property

  '   Parent Cube
  Public ReadOnly Property Cube() As Cube
    Get
      Me.CheckDisposed()
      Return Me._model.Cube
    End Get
  End Property

  '   Gibt eine schreibgeschützte Auflistung aller Tabellen zurück.
  Public ReadOnly Property AsReadOnly() As System.Collections.ObjectModel.ReadOnlyCollection(Of Table)
    Get
      ' The result is a snapshot copied from the dictionary's values. Tables added or removed
      ' afterwards are not reflected in it.
      Me.CheckDisposed()
      Dim coll As New List(Of Table)
      Dim dic As KeyValuePair(Of Integer, Table)
      For Each dic In Me._tables
        coll.Add(dic.Value)
      Next
      Return coll.AsReadOnly()
    End Get
  End Property

  '   Anzahl der Tabellen
  Public ReadOnly Property Count() As Integer
    Get
      ' Count reads the dictionary directly and, unlike most members, performs no disposed check.
      Return Me._tables.Count
    End Get
  End Property

#End Region ' Properties

#Region "CollectionBase"

  '   Ersetzt eine Tabelle durch ihre konvertierte Kopie
  Private Sub CopyTable(oldTable As Table, newTable As Table)
    ' The new table must carry the old table's key, because it is written into the same dictionary
    ' slot; with differing keys the collection would map one key to another table's object.
    If oldTable.GetKeyValue() <> newTable.GetKeyValue() Then
      Throw New ArgumentException("ArgumentException1")
    End If

    ' Overwriting the entry leaves the old table object unreachable through this collection.
    Me._tables(newTable.GetKeyValue()) = newTable

    '  migrate properties to new type:
    Dim dvm As DataModelView.ModelView
    ' Each model view of the parent model is told to swap in the new table, so views and the
    ' collection keep pointing at the same object.
    For Each dvm In Me._model.ModelViews
      dvm.ReplaceTable(newTable)
    Next
  End Sub

#End Region ' CollectionBase

#Region "Add"

  '   Fügt eine neue Tabelle der vorgegebenen Tabellenart hinzu
  Public Function Add(identity As Identification.IdentityBase, tableType As TableType) As Table
    ' Dispatches to the FullAccess or MemoryStream path; any other TableType value throws an
    ' ArgumentException naming the value.
    Select Case tableType
      Case TableType.FullAccess
        Return Me.Add(identity)
      Case TableType.MemoryStream
        Return Me.AddMemoryStream(identity)
      Case Else
        Throw New ArgumentException(String.Format("{0}", tableType))
    End Select
  End Function

  Public Function Add(identityKey As String) As Table
    ' -1 is passed as the initial column capacity when the caller gives none.
    Return Me.Add(identityKey, -1)
  End Function

  Public Function Add(identityKey As String, initialColumnCapacity As Integer) As Table
    ' An identity key unknown to the cube yields Nothing instead of an exception, so callers of
    ' these overloads must check the result.
    Dim identity As Identification.IdentityBase = Me._model.Cube.Identities(identityKey)
    If identity Is Nothing Then
      Return Nothing
    End If

    Return Me.Add(identity, initialColumnCapacity)
  End Function

  Public Function Add(identityKey As Identification.IdentityKey) As Table
    Return Me.Add(identityKey, -1)
  End Function

  Friend Function Add(identityKeyValue As Integer) As Table
    ' Friend entry point used by InitialLoad with a raw identity key value; it is wrapped in an
    ' IdentityKey and resolved like the public overload.
    Return Me.Add(New IdentityKey(identityKeyValue), -1)
  End Function

  Public Function Add(identityKey As Identification.IdentityKey, initialColumnCapacity As Integer) As Table
    Dim identity As Identification.IdentityBase = Me._model.Cube.Identities(identityKey)
    If identity Is Nothing Then
      Return Nothing
    End If

    Return Me.Add(identity, initialColumnCapacity)
  End Function

  Public Function Add(identity As Identification.IdentityBase) As Table
    ' The public paths always pass -1 as table key value. Only the private loading overloads
    ' supply a key taken from the stream.
    Return Me.Create(identity, -1, -1, TableType.FullAccess)
  End Function

  Public Function Add(identity As Identification.IdentityBase, initialColumnCapacity As Integer) As Table
    Return Me.Create(identity, -1, initialColumnCapacity, TableType.FullAccess)
  End Function

  Public Function AddMemoryStream(identityKey As String) As MemoryStreamTable
    Return Me.AddMemoryStream(identityKey, -1)
  End Function

  Public Function AddMemoryStream(identityKey As Identification.IdentityKey) As MemoryStreamTable
    Return Me.AddMemoryStream(identityKey, -1)
  End Function

  Friend Function AddMemoryStream(identityKeyValue As Integer) As MemoryStreamTable
    Return Me.AddMemoryStream(New IdentityKey(identityKeyValue), -1)
  End Function

  Public Function AddMemoryStream(identity As Identification.IdentityBase) As MemoryStreamTable
    ' The cast relies on Create returning a MemoryStreamTable, which holds only when the identity
    ' was not already tied to another table.
    Return CType(Me.Create(identity, -1, -1, TableType.MemoryStream), MemoryStreamTable)
  End Function

  Public Function AddMemoryStream(identityKey As String, initialColumnCapacity As Integer) As MemoryStreamTable
    Dim identity As Identification.IdentityBase = Me._model.Cube.Identities(identityKey)
    If identity Is Nothing Then
      Return Nothing
    End If

    Return Me.AddMemoryStream(identity, initialColumnCapacity)
  End Function

  Public Function AddMemoryStream(identityKey As Identification.IdentityKey, initialColumnCapacity As Integer) As MemoryStreamTable
    Dim identity As Identification.IdentityBase = Me._model.Cube.Identities(identityKey)
    If identity Is Nothing Then
      Return Nothing
    End If

    Return Me.AddMemoryStream(identity, initialColumnCapacity)
  End Function

  Public Function AddMemoryStream(identity As Identification.IdentityBase, initialColumnCapacity As Integer) As MemoryStreamTable
    Return CType(Me.Create(identity, -1, initialColumnCapacity, TableType.MemoryStream), MemoryStreamTable)
  End Function

  Private Function Add(identityKeyValue As Integer, tableKeyValue As Integer, initialColumnCapacity As Integer) As Table
    ' These two private overloads serve InitialLoad when stream keys are kept. Like the public
    ' ones, they return Nothing for an identity the cube does not know.
    Dim identity As Identification.IdentityBase = CType(Me._model.Cube.Identities(identityKeyValue), Identification.IdentityBase)
    If identity Is Nothing Then
      Return Nothing
    End If

    Return Me.Create(identity, tableKeyValue, initialColumnCapacity, TableType.FullAccess)
  End Function

  Private Function AddMemoryStream(identityKeyValue As Integer, tableKeyValue As Integer, initialColumnCapacity As Integer) As MemoryStreamTable
    Dim identity As Identification.IdentityBase = CType(Me._model.Cube.Identities(identityKeyValue), Identification.IdentityBase)
    If identity Is Nothing Then
      Return Nothing
    End If

    Return CType(Me.Create(identity, tableKeyValue, initialColumnCapacity, TableType.MemoryStream), MemoryStreamTable)
  End Function

  '   wird dazu verwendet eine Tabelle zu erzeugen
  '   ist die Identity bereits einer Tabelle zugeordnet, wird diese zurückgegeben
  Private Function Create(identity As Identification.IdentityBase, tableKeyValue As Integer, initialColumnCapacity As Integer, tableKind As TableType) As Table
    ' Steps run in a fixed order: disposed check, reuse of an existing table, construction, entry
    ' in the dictionary, link from identity to table in the model, then the model's table-added
    ' notification, so the table is fully registered before anyone is notified.
    Dim newTable As Table = Nothing

    Me.CheckDisposed()

    ' An identity can back only one table. If it already has one, a warning with that table's name
    ' is reported and the existing table is returned, whatever kind was requested.
    newTable = CType(Me._model.Identities.GetUsedInTable(identity), Table)
    If newTable IsNot Nothing Then
      Application.ReportWarning(String.Format("{0}", newTable.Name))
      Return newTable
    End If

    Select Case tableKind
      Case TableType.MemoryStream
        newTable = New MemoryStreamTable(identity, Me._model, tableKeyValue, initialColumnCapacity)
      Case TableType.FullAccess
        newTable = New FullAccessTable(identity, Me._model, tableKeyValue, initialColumnCapacity)
      Case Else
        Throw New ArgumentException(String.Format("Ungültiger Tabellen Typ für Erzeugung: {0}({1}).", identity.Name, tableKind.ToString()))
    End Select

    '  add to list of tables
    Me._tables.Add(newTable.GetKeyValue(), newTable)

    Me._model.Identities.AddUsedInTable(identity, newTable)

    Me._model.OnTableAdded(newTable)

    Return newTable
  End Function

#End Region ' Add

#Region "Contains"

  Public ReadOnly Property Contains(identitySourceKey As String) As Boolean
    Get
      Me.CheckDisposed()
      ' The lookup goes through the model's identity registry, and the result is then confirmed
      ' against this collection's dictionary. An identity with no table gives False.
      Dim foundTable As Table = CType(Me._model.Identities.GetUsedInTable(identitySourceKey), Table)
      If foundTable Is Nothing Then
        Return False
      End If
      Return Me._tables.ContainsKey(foundTable.GetKeyValue())
    End Get
  End Property

  Public ReadOnly Property Contains(key As Identification.TableKey) As Boolean
    Get
      Me.CheckDisposed()
      ' Checks only the table key, without consulting the identity registry.
      Return Me._tables.ContainsKey(key.Value)
    End Get
  End Property

  Public ReadOnly Property Contains(Identity As Identification.IdentityBase) As Boolean
    Get
      Me.CheckDisposed()
      Dim foundTable As Table = CType(Me._model.Identities.GetUsedInTable(Identity), Table)
      If foundTable Is Nothing Then
        Return False
      End If
      Return Me._tables.ContainsKey(foundTable.GetKeyValue())
    End Get
  End Property

#End Region ' Contains

#Region "Indexer"

  '   Index nach dem Identity-Key-Namen (string)
  Public Default ReadOnly Property Item(key As String) As Table
    Get
      Me.CheckDisposed()
      ' Resolution goes through the model's identity registry rather than the local dictionary; an
      ' identity without a table yields Nothing.
      Return CType(Me._model.Identities.GetUsedInTable(key), Table)
    End Get
  End Property

  '   Index nach der Table-Identity
  Public Default ReadOnly Property Item(Identity As Identification.IdentityBase) As Table
    Get
      Me.CheckDisposed()
      Return CType(Me._model.Identities.GetUsedInTable(Identity), Table)
    End Get
  End Property

  '   Index nach dem Identity-Key
  Public Default ReadOnly Property Item(key As Identification.IdentityKey) As Table
    Get
      Me.CheckDisposed()
      Return CType(Me._model.Identities.GetUsedInTable(key), Table)
    End Get
  End Property

  '   Index nach dem Table-Key
  Public Default ReadOnly Property Item(key As TableKey) As Table
    Get
      ' Delegates to the integer indexer, which performs the disposed check and returns Nothing
      ' for a missing key.
      Return CType(Me(key.Value), Table)
    End Get
  End Property

  Friend Default ReadOnly Property Item(tableKeyValue As Integer) As Table
    Get
      Me.CheckDisposed()
      Dim foundTable As Table = Nothing
      ' TryGetValue avoids the KeyNotFoundException that a plain dictionary index would raise for
      ' an unknown key.
      If Me._tables.TryGetValue(tableKeyValue, foundTable) Then
        Return foundTable
      End If
      Return Nothing
    End Get
  End Property

#End Region ' Indexer

#Region "Methods"

  ''' <summary>
  ''' This method disposes the table but does not remove the dictionary entry itself. As the note in
  ''' Clear says, the entry is removed during the table's own disposal, through Remove(Table). An
  ''' unknown key returns False.
  ''' </summary>
  Public Function Remove(key As Identification.TableKey) As Boolean
    Dim existingTable As Table = Nothing
    Me.CheckDisposed()
    If Me.TryGetTable(key, existingTable) Then
      existingTable.Dispose()
      Return True
    End If
    Return False
  End Function

  '   entfernt alle Tabellen der Collection
  Public Sub Clear()
    Me.CheckDisposed()
    Dim copyList As List(Of Table) = New List(Of Table)

    ' Die Tabellen werden zuerst in eine temporäre Liste kopiert,
    ' da sie sich beim Entladen aus der Collection entfernen
    Dim curTable As Table
    For Each curTable In Me
      copyList.Add(curTable)
    Next curTable

    ' Disposing while enumerating the live dictionary would modify it mid-loop, and .NET
    ' dictionaries throw InvalidOperationException in that case.
    For Each curTable In copyList
      curTable.Dispose()
    Next curTable
  End Sub

  Friend Sub Remove(removedTable As Table)
    ' Dictionary.Remove returns False for a missing key without throwing, so a repeated removal is
    ' harmless.
    Me._tables.Remove(removedTable.GetKeyValue())
  End Sub

  '   leere Tabellen werden entfernt
  Public Sub Purge(purgeColumns As Boolean)
    ' When purgeColumns is set, columns are purged first, so a table whose columns all get purged
    ' counts as empty in the same pass. A table is marked if it has no columns, or if it has
    ' columns but no rows. For example, three columns and zero rows is purged, and zero columns is
    ' purged whatever its row count.
    Dim tableKeysToPurge As List(Of Identification.TableKey)
    Dim curTable As Table

    tableKeysToPurge = New List(Of Identification.TableKey)()

    For Each tablesToPurge As KeyValuePair(Of Integer, Table) In Me._tables
      curTable = tablesToPurge.Value

      If purgeColumns Then
        curTable.Columns.Purge()
      End If

      '  mark table to be purged
      If curTable.Columns.Count = 0 Then
        tableKeysToPurge.Add(curTable.Key)
      ElseIf curTable.Rows.Count = 0 Then
        tableKeysToPurge.Add(curTable.Key)
      End If
    Next

    '  remove marked table keys from list
    Dim k As Identification.TableKey
    ' Removal happens after the loop because Remove disposes the table, which shrinks _tables and
    ' would break the enumeration above.
    For Each k In tableKeysToPurge
      Me.Remove(k)
    Next
  End Sub

#End Region ' Methods

#Region "Convert"

  Public Function CanConvertTo(item As Table, newType As TableType) As Boolean
    ' Converting to the current type reports False, while ConvertTo treats the same case as a
    ' no-op returning the item.
    If item.TableType = newType Then Return False
    Select Case newType
      Case TableType.FullAccess : Return True
      Case TableType.MemoryStream : Return True
      Case Else : Return False
    End Select
  End Function

  Public Function ConvertTo(item As Table, newType As TableType) As Table
    ' Returns the same object when no conversion is needed, so callers can always use the result
    ' in place of the argument.
    If item.TableType = newType Then Return item
    Select Case newType
      Case TableType.FullAccess : Return Me.ConvertToFullAccess(item)
      Case TableType.MemoryStream : Return Me.ConvertToMemoryStream(item)
      Case Else : Throw New ArgumentException(String.Format("Invalid table type: {0}.", newType), "newType")
    End Select
  End Function

  Public Function ConvertToFullAccess(item As Table) As FullAccessTable
    If item Is Nothing Then Throw New ArgumentNullException("item", "Cannot convert NULL to FullAccessTable.")

    ' Both tables must belong to the same model, compared by model key, because the copy is
    ' written into this collection's dictionary and this model's views.
    If Not (item.Model.Key = Me._model.Key) Then
      Throw New ArgumentException("Dieses Table kann nur zwischen Tabellen des selben Workbooks konvertiert werden.")
    End If

    If TypeOf item Is FullAccessTable Then Return CType(item, FullAccessTable)

    ' The new table is built from the old one and swapped in under the same key. Only then does
    ' the old object get DisposeCopy, the release path conversions use instead of Dispose.
    Dim newTable As New FullAccessTable(item)
    Me.CopyTable(item, newTable)
    item.DisposeCopy()
    Return newTable
  End Function

  Public Function ConvertToMemoryStream(item As Table) As MemoryStreamTable
    If item Is Nothing Then Throw New ArgumentNullException("item", "Cannot convert NULL to MemoryStreamTable.")
    ' Same swap sequence as ConvertToFullAccess: an item that already has the target type is
    ' returned unchanged, and otherwise the copy replaces it before the old table is released.
    If TypeOf item Is MemoryStreamTable Then Return CType(item, MemoryStreamTable)

    Dim newTable As New MemoryStreamTable(item)
    Me.CopyTable(item, newTable)
    item.DisposeCopy()
    Return newTable
  End Function

#End Region ' Convert

#Region "Try-Get"

  '   Versucht eine Tabelle anhand des Identity-Key-Namens zu ermitteln.
  '   Ein Fehler wird niemals ausgelöst.
  Public Function TryGetTable(key As String, ByRef item As Table) As Boolean
    Me.CheckDisposed()
    ' The lookup goes through the string indexer. When no table is found, the ByRef item is left
    ' untouched rather than set to Nothing.
    Dim foundTable As Table = CType(Me(key), Table)
    If foundTable IsNot Nothing Then
      item = foundTable
      Return True
    End If
    Return False
  End Function

  '   Versucht eine Tabelle anhand des Table-Keys zu ermitteln.
  '   Ein Fehler wird niemals ausgelöst.
  Public Function TryGetTable(key As TableKey, ByRef item As Table) As Boolean
    Me.CheckDisposed()
    ' Delegates to the Friend integer overload, which reads the dictionary directly.
    Return Me.TryGetTable(key.Value, item)
  End Function

  '   Versucht eine Tabelle anhand der Table-Identity zu ermitteln.
  '   Ein Fehler wird niemals ausgelöst.
  Public Function TryGetTable(tableIdentity As Identification.IdentityBase, ByRef item As Table) As Boolean
    Me.CheckDisposed()
    Dim foundTable As Table = CType(Me(tableIdentity), Table)
    If foundTable IsNot Nothing Then
      item = foundTable
      Return True
    End If
    Return False
  End Function

#End Region ' Try-Get

#Region "Internal-Helpers"

  '   Looks up a table by its table key value
  Friend Function TryGetTable(tableKeyValue As Integer, ByRef foundTable As Table) As Boolean
    ' No disposed check here; this Friend overload is a plain dictionary lookup.
    Return Me._tables.TryGetValue(tableKeyValue, foundTable)
  End Function

  Friend Function TryGetColumn(columnKeyValue As Integer, ByRef column As ColumnBase) As Boolean
    ' The column registry spans every table of this collection and is looked up by column key
    ' value alone.
    Return Me._columns.TryGetValue(columnKeyValue, column)
  End Function

  '   Versucht eine Column anhand des Column-Keys zu ermitteln.
  '   Ein Fehler wird niemals ausgelöst.
  Public Function TryGetColumn(key As ColumnKey, ByRef item As ColumnBase) As Boolean
    Me.CheckDisposed()
    Return Me._columns.TryGetValue(key.Value, item)
  End Function

  Friend Sub SetColumn(column As ColumnBase)
    ' SetColumn and UpdateColumn both insert or overwrite by key, so the last column registered
    ' under a key wins.
    Me._columns(column.GetKeyValue()) = column
  End Sub

  Friend Sub AddColumn(column As ColumnBase)
    ' AddColumn keeps the existing entry on a duplicate key, so the first column registered under
    ' a key wins.
    If Not Me._columns.ContainsKey(column.GetKeyValue()) Then
      Me._columns.Add(column.GetKeyValue(), column)
    End If
  End Sub

  Friend Sub UpdateColumn(column As ColumnBase)
    Me._columns(column.GetKeyValue()) = column
  End Sub

  Friend Sub RemoveColumn(column As ColumnBase)
    '  only do when key is contained
    If Me._columns.ContainsKey(column.GetKeyValue()) Then
      Me._columns.Remove(column.GetKeyValue())
    End If
  End Sub

#End Region ' Internal-Helpers

#Region "IEnumerable"

  Public Function GetEnumerator() As IEnumerator(Of Table) Implements IEnumerable(Of Table).GetEnumerator
    ' Enumerates the live dictionary values, so adding or removing tables during a For Each over
    ' this collection throws; Clear copies the tables first for that reason.
    Return Me._tables.Values.GetEnumerator()
  End Function

  'Gibt einen Enumerator zurück
  Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
    ' The non-generic interface method reuses the generic enumerator.
    Return Me.GetEnumerator()
  End Function

#End Region ' IEnumerable

#Region "IDisposable"

  '   Bereinigt das Collection-Objekt aus dem Arbeitsspeicher
  Friend Sub Dispose()
    ' Repeated calls do nothing. Clear runs before _isDisposed is set, because Clear calls
    ' CheckDisposed and would otherwise throw.
    If Not Me.IsDisposed Then
      Me.Clear()

      Me._columns = Nothing

      ' Model ungültig machen
      Me._model = Nothing

      Me._isDisposed = True
    End If
  End Sub

  '   Entlädt alle Tabellen und das Collection-Objekt
  Friend Sub DisposeAll()
    ' Unlike Dispose, this calls DisposeAll on each table while enumerating the dictionary
    ' directly, then clears the dictionary and drops it itself.
    Dim curTable As Table
    For Each curTable In Me
      curTable.DisposeAll()
    Next

    Me._tables.Clear()
    Me._tables = Nothing

    Me._columns.Clear()
    Me._columns = Nothing

    Me._model = Nothing

    Me._isDisposed = True
  End Sub

  '   Gibt an, ob das Objekt aus dem Arbeitsspeicher bereits entfernt wird
  Public ReadOnly Property IsDisposed() As Boolean
    Get
      ' Reads the flag without a disposed check, so it stays callable after disposal.
      Return Me._isDisposed
    End Get
  End Property

  '   Überprüft den Zugriff
  Private Sub CheckDisposed()
    If Me.IsDisposed Then
      ' The exception carries the full type name of this collection as its object name.
      Throw New ObjectDisposedException(GetType(ModelTableCollection).FullName)
    End If
  End Sub

#End Region ' IDisposable

End Class

End Namespace
