' Model-level units are kept as unit-name strings in the model metadata and cached in typed
' fields. TryGetUnit and TrySetUnit convert between metadata entries and unit objects through
' UnitFactory. Each unit property reads the metadata on first access, caches the result, and
' returns Nothing for a missing or Unknown unit. GetUnit and SetUnit dispatch on UnitType to those
' properties, so callers need not know which property holds which kind.
Imports Belritro.simplebim.Developer.Core.Units
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView

Namespace DataModel

    Partial Public NotInheritable Class Model
        Implements IDisposable
        Implements ReferenceGeometry.IWithAppearance3D

        Implements IComparable(Of Model)

#Region "Model Units"

        ''' <summary>
        ''' Returns Nothing when the metadata has no entry for the key; otherwise the stored name is
        ''' handed to UnitFactory.GetUnit.
        ''' </summary>
        Private Function TryGetUnit(key As String) As UnitDefinitionBase
            Dim unitName As String = Nothing
            If Not Metadata.TryGetValue(key, unitName) Then Return Nothing
            Return UnitFactory.GetUnit(unitName)
        End Function

        Private Sub TrySetUnit(key As String, unit As UnitDefinitionBase)
            ' Passing Nothing deletes the metadata entry, so clearing a unit also removes what
            ' TryGetUnit would find later.
            If unit Is Nothing Then
                Me.Metadata.Remove(key)
            Else
                Me.Metadata.Set(key, UnitFactory.ToString(unit))
            End If
        End Sub


        ''' <summary>
        ''' Gets the unit of the given unit type written in metadata
        ''' </summary>
        Public Function GetUnit(unitType As UnitType) As UnitDefinitionBase
            Me.ThrowIfDisposed()

            ' Each listed type returns its property, and any other type falls through to Nothing.
            ' Currency, Frequency, Quantity, Energy and Resistance can be read here even though
            ' SetUnit returns False for them.
            Select Case unitType
                Case UnitType.Count
                    Return Me.CountUnit
                Case UnitType.Length
                    Return Me.LengthUnit
                Case UnitType.Area
                    Return Me.AreaUnit
                Case UnitType.Volume
                    Return Me.VolumeUnit
                Case UnitType.Mass
                    Return Me.MassUnit
                Case UnitType.Angle
                    Return Me.AngleUnit
                Case UnitType.Temperature
                    Return Me.TemperatureUnit
                Case UnitType.Time
                    Return Me.TimeUnit
                Case UnitType.Power
                    Return Me.PowerUnit
                Case UnitType.Pressure
                    Return Me.PressureUnit
                Case UnitType.SoundPressure
                    Return Me.SoundPressureUnit
                Case UnitType.Currency
                    Return Me.CurrencyUnit
                Case UnitType.Frequency
                    Return Me.FrequencyUnit
                Case UnitType.Quantity
                    Return Me.QuantityUnit
                Case UnitType.Energy
                    Return Me.EnergyUnit
                Case UnitType.Resistance
                    Return Me.ResistanceUnit
                Case Else
            End Select

            Return Nothing

        End Function

        ''' <summary>
        ''' Sets the unit (only a unit of supported unit type, otherwise return value is false)
        ''' </summary>
        Public Function SetUnit(unit As UnitDefinitionBase) As Boolean
            Me.ThrowIfDisposed()

            ' The unit's own type picks the property, and only the eleven types listed with
            ' assignments can be set. Quantity, Resistance, Unknown and every other type,
            ' including Currency, Frequency and Energy, which GetUnit reads, leave the model
            ' unchanged and return False.
            Select Case UnitFactory.GetUnitType(unit)
                Case UnitType.Count : Me.CountUnit = unit : Return True
                Case UnitType.Length : Me.LengthUnit = unit : Return True
                Case UnitType.Area : Me.AreaUnit = unit : Return True
                Case UnitType.Volume : Me.VolumeUnit = unit : Return True
                Case UnitType.Mass : Me.MassUnit = unit : Return True
                Case UnitType.Angle : Me.AngleUnit = unit : Return True
                Case UnitType.Temperature : Me.TemperatureUnit = unit : Return True
                Case UnitType.Time : Me.TimeUnit = unit : Return True
                Case UnitType.Power : Me.PowerUnit = unit : Return True
                Case UnitType.Pressure : Me.PressureUnit = unit : Return True
                Case UnitType.SoundPressure : Me.SoundPressureUnit = unit : Return True

                Case UnitType.Quantity
                Case UnitType.Resistance
                Case UnitType.Unknown
                Case Else
            End Select

            Return False
        End Function


        ''' <summary>
        ''' Cache for CountUnit. Nothing means the metadata has not been read yet; a placeholder
        ''' named Unknown means it was read and nothing usable was found.
        ''' </summary>
        Private _CountUnit As Units.CountUnit
        ''' <summary>
        ''' Holds the counting unit of the model.
        ''' </summary>
        Public Property CountUnit() As Units.CountUnit
            Get
                Me.ThrowIfDisposed()
                If Me._CountUnit Is Nothing Then
                    Dim unit As UnitDefinitionBase = Me.TryGetUnit(KeywordStrings.model_units_count)
                    ' A metadata entry that holds a unit of another kind is ignored, as if it were
                    ' absent.
                    If unit IsNot Nothing AndAlso TypeOf unit Is Units.CountUnit Then Me._CountUnit = DirectCast(unit, Units.CountUnit)
                End If
                If Me._CountUnit Is Nothing Then
                    ' Caching an Unknown placeholder stops later reads from querying the metadata
                    ' again, and the check below turns the placeholder into Nothing for callers.
                    Me._CountUnit = New Units.CountUnit(Units.CountUnitName.Unknown)
                    Return Nothing
                End If
                If Me._CountUnit.Name = Units.CountUnitName.Unknown Then Return Nothing
                Return Me._CountUnit
            End Get
            Set(value As Units.CountUnit)
                Me.ThrowIfDisposed()
                ' SetValueUpdateMaxAndAvgValue receives the old and new unit only when a cached
                ' value exists, so setting the unit before any read skips this call.
                If Me._CountUnit IsNot Nothing Then SetValueUpdateMaxAndAvgValue(Me._CountUnit, value)
                ' Metadata is written before the cache. Setting Nothing therefore removes the
                ' entry and clears the cache, so the next read goes back to the metadata.
                Me.TrySetUnit(KeywordStrings.model_units_count, value)
                Me._CountUnit = value
            End Set
        End Property

        Public ReadOnly Property HasCountUnit() As Boolean
            Get
                Me.ThrowIfDisposed()
                ' True only when the getter yields a known unit; a missing entry, an entry of the
                ' wrong kind, or one named Unknown gives False.
                Return Me.CountUnit IsNot Nothing
            End Get
        End Property

        Private _Length_Unit As Units.LengthUnit
        ''' <summary>
        ''' Holds the length unit including quantity and basic unit of the model.
        ''' </summary>
        Public Property LengthUnit() As Units.LengthUnit

            Get
                Me.ThrowIfDisposed()

                ' Uses the same lazy read, placeholder and Unknown filtering as CountUnit, with
                ' DimensionalUnitName.Unknown as the placeholder name.
                If _Length_Unit Is Nothing Then
                    Dim unit As UnitDefinitionBase = Me.TryGetUnit(KeywordStrings.model_units_length)
                    If unit IsNot Nothing AndAlso TypeOf unit Is Units.LengthUnit Then _Length_Unit = DirectCast(unit, Units.LengthUnit)
                End If

                If _Length_Unit Is Nothing Then
                    _Length_Unit = New Units.LengthUnit(Units.DimensionalUnitName.Unknown)
                    Return Nothing
                End If

                If _Length_Unit.Name = Units.DimensionalUnitName.Unknown Then Return Nothing

                Return _Length_Unit

            End Get
            Set(value As Units.LengthUnit)

                Me.ThrowIfDisposed()

                If _Length_Unit IsNot Nothing Then SetValueUpdateMaxAndAvgValue(_Length_Unit, value)
                TrySetUnit(KeywordStrings.model_units_length, value)
                _Length_Unit = value

            End Set
        End Property

        Public ReadOnly Property HasLengthUnit() As Boolean
            Get
                Me.ThrowIfDisposed()
                Return Me.LengthUnit IsNot Nothing
            End Get
        End Property

        Private _AreaUnit As Units.AreaUnit
        ''' <summary>
        ''' Holds the area unit of the model.
        ''' </summary>
        Public Property AreaUnit() As Units.AreaUnit

            Get
                Me.ThrowIfDisposed()

                ' Follows the same read-once pattern as LengthUnit, accepting only an AreaUnit
                ' from the area metadata entry.
                If _AreaUnit Is Nothing Then
                    Dim unit As UnitDefinitionBase = Me.TryGetUnit(KeywordStrings.model_units_area)
                    If unit IsNot Nothing AndAlso TypeOf unit Is Units.AreaUnit Then _AreaUnit = DirectCast(unit, Units.AreaUnit)
                End If

                If _AreaUnit Is Nothing Then
                    _AreaUnit = New Units.AreaUnit(Units.DimensionalUnitName.Unknown)
                    Return Nothing
                End If

                If _AreaUnit.Name = Units.DimensionalUnitName.Unknown Then Return Nothing
                Return _AreaUnit
            End Get
            Set(value As Units.AreaUnit)
                Me.ThrowIfDisposed()
                If _AreaUnit IsNot Nothing Then SetValueUpdateMaxAndAvgValue(_AreaUnit, value)
                TrySetUnit(KeywordStrings.model_units_area, value)
                _AreaUnit = value
            End Set
        End Property

        Public ReadOnly Property HasAreaUnit() As Boolean
            Get
                Me.ThrowIfDisposed()
                Return Me.AreaUnit IsNot Nothing
            End Get
        End Property

#End Region

    End Class

End Namespace
