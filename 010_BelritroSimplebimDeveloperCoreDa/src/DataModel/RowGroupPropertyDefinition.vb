' Describes one property of a row group: its identity, column data type, aggregation type, unit
' type, an optional unit override and an optional default value. The Friend constructors fix the
' data type and unit type, and only the override and the default value change later. Unit resolves
' the effective unit by preferring the override over the model's unit table. ApplyUnitDefinition
' pins a new unit once and converts the default value into it. Serialize and the reader
' constructor must stay in step, field by field and in the same order.
Imports System.ComponentModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.Simplebim.Developer.Core.Units

Namespace DataModel
  <DebuggerDisplay("{DebuggerDisplayValue}")>
Public Class RowGroupPropertyDefinition
  Private ReadOnly _identity As IdentityBase
  Private ReadOnly _dataType As Columns.ColumnType
  Private ReadOnly _aggregationType As AggregationType
  Private ReadOnly _unitType As Units.UnitType
  ''' <summary>
  ''' Mutable through SetUnit and ApplyUnitDefinition; when set it takes precedence over the model's
  ''' unit in Unit and is written to the stream by its symbol.
  ''' </summary>
  Private _unitOverride As UnitDefinitionBase
  ''' <summary>
  ''' Its shape must match the aggregation type, a MeasureValue for Single and a MeasureValueList
  ''' for List, because ApplyUnitDefinition casts it directly.
  ''' </summary>
  Private _defaultValue As CellValueBase

  ''' <summary>
  ''' With UnitType None, HasUnit is False and Unit returns Nothing, whatever the data type.
  ''' </summary>
  Friend Sub New(identity As IdentityBase, dataType As Columns.ColumnType, aggregationType As AggregationType)
    _identity = identity
    _dataType = dataType
    _aggregationType = aggregationType
    _unitType = UnitType.None
    _unitOverride = Nothing
  End Sub

  ''' <summary>
  ''' Erzeugt eine neue Instanz der Klasse.
  ''' </summary>
  ''' <param name="identity">Ein Verweis auf eine Identität, die der Spalte zugeordnet ist.</param>
  ''' <param name="unitType">Der Einheitentyp der zu erzeugenden Einheit.</param>
  ''' <param name="aggregationType">Der Aggregationstyp der Spalte.</param>
  Friend Sub New(identity As IdentityBase, unitType As UnitType, aggregationType As AggregationType)
    _identity = identity
    _dataType = Columns.ColumnType.MeasureValue
    _aggregationType = aggregationType
    _unitType = unitType
    _unitOverride = Nothing
  End Sub

  ''' <summary>
  ''' Erzeugt eine neue Instanz der Klasse.
  ''' </summary>
  ''' <param name="identity">Ein Verweis auf eine Identität, die der Spalte zugeordnet ist.</param>
  ''' <param name="unitOverride">Erzwingt die Verwendung der übergebenen Einheitendefinition und überschreibt die Einheitendefinition im übergeordneten Modell.</param>
  ''' <param name="aggregationType">Der Aggregationstyp der Spalte.</param>
  Friend Sub New(identity As IdentityBase, unitOverride As UnitDefinitionBase, aggregationType As AggregationType)
    ' The unit type is taken from the override, so passing Nothing fails with a
    ' NullReferenceException on the first read of its UnitType.
    _identity = identity
    _dataType = Columns.ColumnType.MeasureValue
    _aggregationType = aggregationType
    _unitType = unitOverride.UnitType
    _unitOverride = unitOverride
  End Sub

  Public ReadOnly Property Identity As IdentityBase
    Get
      Return _identity
    End Get
  End Property

  Public ReadOnly Property DataType As Columns.ColumnType
    Get
      Return _dataType
    End Get
  End Property

  ''' <summary>
  ''' Double, MeasureValue and Integer count as numeric; every other column type does not.
  ''' </summary>
  Public ReadOnly Property IsNumeric As Boolean
    Get
      Select Case DataType
        Case Columns.ColumnType.Double, Columns.ColumnType.MeasureValue, Columns.ColumnType.Integer
          Return True

        Case Else
          Return False
      End Select
    End Get
  End Property

  Public ReadOnly Property AggregationType As AggregationType
    Get
      Return _aggregationType
    End Get
  End Property

  Public ReadOnly Property HasUnit As Boolean
    Get
      Return UnitType <> Units.UnitType.None
    End Get
  End Property

  Public ReadOnly Property UnitType As UnitType
    Get
      Return _unitType
    End Get
  End Property

  Public ReadOnly Property HasUnitOverride As Boolean
    Get
      Return _unitOverride IsNot Nothing
    End Get
  End Property

  Public ReadOnly Property UnitOverride As UnitDefinitionBase
    Get
      Return _unitOverride
    End Get
  End Property

  ''' <summary>
  ''' Resolution order: no unit type gives Nothing; otherwise a set override wins; otherwise the
  ''' model's unit registered for the unit type is returned.
  ''' </summary>
  Public Function Unit(model As Model) As UnitDefinitionBase
    If model Is Nothing Then
      Throw New ArgumentException("", "model")
    End If

    If HasUnit Then
      If _unitOverride IsNot Nothing Then
        Return _unitOverride
      End If

      Return model.Units.GetUnit(_unitType)
    End If

    Return Nothing
  End Function


  ''' <summary>
  ''' Replaces the override without converting the default value, unlike ApplyUnitDefinition.
  ''' </summary>
  Friend Sub SetUnit(unit As UnitDefinitionBase)
    _unitOverride = unit
  End Sub

  Public ReadOnly Property HasDefaultValue As Boolean
    Get
      Return _defaultValue IsNot Nothing
    End Get
  End Property

  Public Property DefaultValue As CellValueBase
    Get
      Return _defaultValue
    End Get
    Set(value As CellValueBase)
      _defaultValue = value
    End Set
  End Property

  Public ReadOnly Property IsReference As Boolean
    Get
      If DataType = Columns.ColumnType.ReferencedBy Then
        Return True
      End If

      If DataType = Columns.ColumnType.Reference Then
        Return True
      End If

      Return False
    End Get
  End Property

  ''' <summary>
  ''' Returns True only when the override is newly applied; an existing override or non-convertible
  ''' units return False and leave the default value untouched.
  ''' </summary>
  Friend Function ApplyUnitDefinition(unitOverride As UnitDefinitionBase, model As Model) As Boolean
    If unitOverride Is Nothing Then
      Throw New ArgumentNullException("unitOverride", "")
    End If

    If DataType <> Columns.ColumnType.MeasureValue Then
      Throw New InvalidOperationException("")
    End If

    If HasUnitOverride Then
      Return False
    End If

    Dim baseUnit As UnitDefinitionBase = Unit(model)

    ' When the units cannot be converted, the model's unit is pinned as the override, so
    ' HasUnitOverride becomes True and later calls return False at the earlier check.
    If Not Application.UnitUtility.CanConvertMeasureValue(baseUnit, unitOverride) Then
      _unitOverride = baseUnit
      Return False
    End If

    If HasDefaultValue Then
      ' Der Standardwert wird aus der Einheit des übergeordneten Modells in die neue Einheit konvertiert
      Dim _aggregationType As AggregationType = Me.AggregationType

      ' Example: a default of 2.5 with a conversion factor of 1000 from the model unit to the new
      ' unit is stored as 2500. Aggregation types other than Single and List leave the default
      ' unchanged.
      If _aggregationType = AggregationType.Single Then
        Dim value As Double = DirectCast(_defaultValue, MeasureValue).Value

        Dim converted As Double = Application.UnitUtility.ConvertMeasureValue(value, baseUnit, unitOverride)
        _defaultValue = New MeasureValue(converted)
      ElseIf _aggregationType = AggregationType.List Then
        Dim defaultValues As MeasureValueList = New MeasureValueList

        ' A new list is built and swapped in afterwards instead of changing the items in place.
        For Each value As MeasureValue In DirectCast(_defaultValue, MeasureValueList)
          Dim converted As Double = Application.UnitUtility.ConvertMeasureValue(value.Value, baseUnit, unitOverride)
          defaultValues.AddItem(New MeasureValue(converted))
        Next

        _defaultValue = defaultValues
      End If
    End If

    Return True
  End Function

  Friend Sub Serialize(writer As StreamSectionWriter)
    ' Key count; the reader constructor loops over this many keys.
    writer.WriteInt32(1)
    writer.WriteInt32(Identity.KeyValue)

    writer.WriteInt32(CType(DataType, Int32))

    writer.WriteInt32(CType(AggregationType, Int32))

    writer.WriteInt32(CType(UnitType, Int32))

    If HasUnitOverride Then
      writer.WriteBoolean(True)

      ' Only the symbol is stored; the reader rebuilds the unit definition from it.
      writer.WriteString(_unitOverride.UnitSymbol)
    Else
      writer.WriteBoolean(False)
    End If

    If HasDefaultValue Then
      writer.WriteBoolean(True)

      ' The False passed here must match the False passed to ReadFromStreamSection when reading.
      DefaultValue.AppendToStreamSection(writer, False)
    Else
      writer.WriteBoolean(False)
    End If

  End Sub

  Friend Sub New(reader As StreamSectionReader, merge As Boolean, cube As Cube)
    Dim keyCount As Int32 = reader.ReadInt32()
    Dim count As Int32 = 1

    ' Every stored key is consumed to keep the stream aligned, but only the first one sets the
    ' identity, because _identity is no longer Nothing after that.
    Do While count <= keyCount
      Dim keyValue As Int32 = reader.ReadInt32()

      If _identity Is Nothing Then
        ' The stored key is remapped before lookup (the cube re-keys the identities it reads), so the
        ' identity resolves in the receiving cube.
        keyValue = cube.TranslateIdentityKey(keyValue)

        _identity = cube.Identities.Item(keyValue)
      End If

      count += 1
    Loop

    _dataType = CType(reader.ReadInt32(), Columns.ColumnType)

    _aggregationType = CType(reader.ReadInt32(), AggregationType)

    _unitType = CType(reader.ReadInt32(), UnitType)

    ' A symbol under UnitType Other becomes an OtherUnit; any other symbol is looked up through
    ' UnitUtility. A missing or empty symbol leaves no override.
    If reader.ReadBoolean() Then
      Dim unitSymbol As String = reader.ReadString()

      If Not String.IsNullOrEmpty(unitSymbol) Then
        If UnitType = UnitType.Other Then
          _unitOverride = New OtherUnit(unitSymbol)

        ElseIf UnitType = UnitType.SoundPressure Then
          If unitSymbol = "" Then
            _unitOverride = New SoundPressureUnit(SoundPressureUnitName.Unknown)
          End If
        End If

        If _unitOverride Is Nothing Then
          _unitOverride = Application.UnitUtility.GetUnitDefinition(unitSymbol)
        End If
      End If
    End If

    If reader.ReadBoolean() Then
      ' The data type and aggregation type read above choose how the default value is decoded, so
      ' they must be read first.
      DefaultValue = CellValueBase.ReadFromStreamSection(reader, _dataType, _aggregationType, False)

    End If

  End Sub

  <EditorBrowsable(EditorBrowsableState.Never)>
  Public ReadOnly Property DebuggerDisplayValue As String
    Get
      ' Shown by the DebuggerDisplay attribute on the class; it needs Identity to be set.
      Return String.Format("Column: {0} (key: {1})", Identity.Name, Identity.SourceKey)
    End Get
  End Property

End Class
End Namespace
