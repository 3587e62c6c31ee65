' Keeps the model's unit for each measured quantity in one dictionary keyed by UnitType, seeded in
' the constructor with a default instance for every quantity except ElectricVoltage. The typed
' properties and the generic GetUnit, TryGetUnit and SetUnit all read or write that same
' dictionary, and their getters treat a stored unit whose name is unknown as if no unit were set.
' Most typed setters pass the old and new unit to the owning Model's ApplyUnitChange before
' storing the new one, so the model hears of a switch between two known units. Dispose empties the
' dictionary and drops the model reference, after which the checked members throw
' ObjectDisposedException.
Imports Belritro.Simplebim.Developer.Core.Units
Imports Belritro.Simplebim.Developer.Core.Application
Namespace DataModel
    ''' <summary>
    ''' Can be built only through the Friend constructor, so every instance is created by code in
    ''' this assembly and tied to a Model parent.
    ''' </summary>
    Public NotInheritable Class ModelUnits
        Implements IEnumerable(Of UnitDefinitionBase)

        ''' <summary>
        ''' Owning model. The setters call its ApplyUnitChange, and Dispose sets it to Nothing.
        ''' </summary>
        Private _Base As Model
        ''' <summary>
        ''' Holds one slot per UnitType. Setters write through the indexer, so an assignment adds
        ''' the key if it is missing and otherwise replaces the stored instance.
        ''' </summary>
        Private _AllUnits As Dictionary(Of UnitType, UnitDefinitionBase)
        ''' <summary>
        ''' Set once by Dispose and never reset. _VerifyNotDisposed reads it through IsDisposed.
        ''' </summary>
        Private _IsDisposed As Boolean
        ''' <summary>
        ''' The parent is stored as given. It is first used when a setter calls ApplyUnitChange, so
        ''' a Nothing parent shows up only then.
        ''' </summary>
        Friend Sub New(parent As Model)
            _Base = parent

            ' Seeds seventeen slots with Add, each under a distinct key. ElectricVoltage gets
            ' none, so ElectricVoltageUnit, GetUnit and enumeration see no voltage entry until a
            ' value is assigned.
            _AllUnits = New Dictionary(Of UnitType, UnitDefinitionBase)
            _AllUnits.Add(UnitType.Count, New CountUnit())
            _AllUnits.Add(UnitType.Length, New LengthUnit())
            _AllUnits.Add(UnitType.Area, New AreaUnit())
            _AllUnits.Add(UnitType.Volume, New VolumeUnit())
            ' Mass is the only seeded unit built with an explicit name, MassUnitName.Unknown. The
            ' Mass slot therefore starts unknown, and MassUnit and HasMassUnit report nothing
            ' until a known mass unit is assigned.
            _AllUnits.Add(UnitType.Mass, New MassUnit(MassUnitName.Unknown))
            _AllUnits.Add(UnitType.Angle, New AngleUnit())
            _AllUnits.Add(UnitType.Temperature, New TemperatureUnit())
            _AllUnits.Add(UnitType.Time, New TimeUnit())
            _AllUnits.Add(UnitType.Power, New PowerUnit())
            _AllUnits.Add(UnitType.ThermalTransmittance, New ThermalTransmittanceUnit())
            _AllUnits.Add(UnitType.VolumetricFlowrate, New VolumetricFlowrateUnit())
            _AllUnits.Add(UnitType.Pressure, New PressureUnit())
            _AllUnits.Add(UnitType.LinearVelocity, New LinearVelocityUnit())
            _AllUnits.Add(UnitType.SoundPressure, New SoundPressureUnit())
            _AllUnits.Add(UnitType.ElectricCurrent, New ElectricCurrentUnit())
            _AllUnits.Add(UnitType.Force, New ForceUnit())
            _AllUnits.Add(UnitType.Monetary, New MonetaryUnit())
        End Sub

        ''' <summary>
        ''' Untyped lookup that reports success instead of returning Nothing. It returns True only
        ''' when the slot exists and its name is known, so a seeded but unknown slot gives False
        ''' just like a missing one.
        ''' </summary>
        Public Function TryGetUnit(unitType As UnitType, ByRef unit As UnitDefinitionBase) As Boolean
            Dim result As UnitDefinitionBase = Nothing
            _VerifyNotDisposed()
            ' TryGetValue fails only for a key never seeded or assigned, which can be
            ' ElectricVoltage or any UnitType outside the seeded set.
            If _AllUnits.TryGetValue(unitType, result) Then
                If Not result.IsUnitNameUnknown Then
                    unit = result
                    Return True
                End If
            End If
            ' On False the ByRef argument is left exactly as the caller passed it, not cleared.
            ' Callers must check the result before reading unit.
            Return False
        End Function

        ''' <summary>
        ''' Same test as TryGetUnit, but it returns Nothing on failure, so a missing slot and an
        ''' unknown-named slot look the same to the caller.
        ''' </summary>
        Public Function GetUnit(unitType As UnitType) As UnitDefinitionBase
            Dim unit As UnitDefinitionBase = Nothing
            _VerifyNotDisposed()
            If _AllUnits.TryGetValue(unitType, unit) Then
                If unit.IsUnitNameUnknown Then
                    unit = Nothing
                Else
                    Return unit
                End If
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Routes an untyped unit to the matching typed setter, so any model notification that
        ''' setter makes also happens here. It returns True when a branch handled the UnitType and
        ''' False for any UnitType not listed.
        ''' </summary>
        Public Function SetUnit(unit As UnitDefinitionBase) As Boolean
            ' The disposal check comes before unit is read, so a disposed instance throws
            ' ObjectDisposedException even when unit is Nothing.
            _VerifyNotDisposed()
            ' unit is dereferenced here without a check, so a Nothing argument fails at this line
            ' instead of returning False.
            Dim unitType = unit.UnitType
            ' Each branch casts with CType, so the object's runtime type must match the UnitType
            ' it reports, or the cast throws InvalidCastException before anything is stored.
            Select Case unitType
                Case UnitType.LinearVelocity
                    Me.LinearVelocityUnit = CType(unit, LinearVelocityUnit)
                Case UnitType.Monetary
                    Me.MonetaryUnit = CType(unit, MonetaryUnit)
                Case UnitType.ElectricCurrent
                    Me.ElectricCurrentUnit = CType(unit, ElectricCurrentUnit)
                Case UnitType.ThermalTransmittance
                    Me.ThermalTransmittanceUnit = CType(unit, ThermalTransmittanceUnit)
                Case UnitType.Area
                    Me.AreaUnit = CType(unit, AreaUnit)
                Case UnitType.Time
                    Me.TimeUnit = CType(unit, TimeUnit)
                Case UnitType.Volume
                    Me.VolumeUnit = CType(unit, VolumeUnit)
                Case UnitType.VolumetricFlowrate
                    Me.VolumetricFlowrateUnit = CType(unit, VolumetricFlowrateUnit)
                Case UnitType.Temperature
                    Me.TemperatureUnit = CType(unit, TemperatureUnit)
                Case UnitType.Angle
                    Me.AngleUnit = CType(unit, AngleUnit)
                Case UnitType.Pressure
                    Me.PressureUnit = CType(unit, PressureUnit)
                Case UnitType.Force
                    Me.ForceUnit = CType(unit, ForceUnit)
                Case UnitType.Mass
                    Me.MassUnit = CType(unit, MassUnit)
                ' ElectricVoltage has a branch here even though the constructor seeds no slot for
                ' it. The first call adds the key through the typed setter.
                Case UnitType.ElectricVoltage
                    Me.ElectricVoltageUnit = CType(unit, ElectricVoltageUnit)
                Case UnitType.SoundPressure
                    Me.SoundPressureUnit = CType(unit, SoundPressureUnit)
                Case UnitType.Length
                    Me.LengthUnit = CType(unit, LengthUnit)
                Case UnitType.Count
                    Me.CountUnit = CType(unit, CountUnit)
                Case UnitType.Power
                    Me.PowerUnit = CType(unit, PowerUnit)
                ' Unlisted UnitType values leave the dictionary untouched and signal failure with
                ' False rather than an exception.
                Case Else
                    Return False
            End Select
            Return True
        End Function

        ''' <summary>
        ''' Each Has* property goes through the typed getter, so it is False both when the slot
        ''' holds an unknown-named unit and when the slot does not exist.
        ''' </summary>
        Public ReadOnly Property HasCountUnit As Boolean
            Get
                _VerifyNotDisposed()
                Return Me.CountUnit IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property HasLengthUnit As Boolean
            Get
                _VerifyNotDisposed()
                Return Me.LengthUnit IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property HasAreaUnit As Boolean
            Get
                _VerifyNotDisposed()
                Return Me.AreaUnit IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property HasVolumeUnit As Boolean
            Get
                _VerifyNotDisposed()
                Return Me.VolumeUnit IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' The Mass slot is seeded with an explicitly unknown name, so this stays False until a
        ''' known mass unit is set.
        ''' </summary>
        Public ReadOnly Property HasMassUnit As Boolean
            Get
                _VerifyNotDisposed()
                Return Me.MassUnit IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property HasAngleUnit As Boolean
            Get
                _VerifyNotDisposed()
                Return Me.AngleUnit IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property HasTemperatureUnit As Boolean
            Get
                _VerifyNotDisposed()
                Return Me.TemperatureUnit IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property HasTimeUnit As Boolean
            Get
                _VerifyNotDisposed()
                Return Me.TimeUnit IsNot Nothing
            End Get
        End Property
        Public ReadOnly Property HasPowerUnit As Boolean
            Get
                _VerifyNotDisposed()
                Return Me.PowerUnit IsNot Nothing
            End Get
        End Property
        Public ReadOnly Property HasPressureUnit As Boolean
            Get
                _VerifyNotDisposed()
                Return Me.PressureUnit IsNot Nothing
            End Get
        End Property
        Public ReadOnly Property HasSoundPressureUnit As Boolean
            Get
                _VerifyNotDisposed()
                Return Me.SoundPressureUnit IsNot Nothing
            End Get
        End Property
        Public ReadOnly Property HasForceUnit As Boolean
            Get
                _VerifyNotDisposed()
                Return Me.ForceUnit IsNot Nothing
            End Get
        End Property
        Public ReadOnly Property HasElectricCurrentUnit As Boolean
            Get
                _VerifyNotDisposed()
                Return Me.ElectricCurrentUnit IsNot Nothing
            End Get
        End Property
        ''' <summary>
        ''' False from construction until ElectricVoltageUnit is first assigned, because the
        ''' constructor creates no voltage slot.
        ''' </summary>
        Public ReadOnly Property HasElectricVoltageUnit As Boolean
            Get
                _VerifyNotDisposed()
                Return Me.ElectricVoltageUnit IsNot Nothing
            End Get
        End Property
        Public ReadOnly Property HasThermalTransmittanceUnit As Boolean
            Get
                _VerifyNotDisposed()
                Return Me.ThermalTransmittanceUnit IsNot Nothing
            End Get
        End Property
        Public ReadOnly Property HasLinearVelocityUnit As Boolean
            Get
                _VerifyNotDisposed()
                Return Me.LinearVelocityUnit IsNot Nothing
            End Get
        End Property
        Public ReadOnly Property HasVolumetricFlowrateUnit As Boolean
            Get
                _VerifyNotDisposed()
                Return Me.VolumetricFlowrateUnit IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Same check as the other Has* properties. Its setter differs from most in that it never
        ''' notifies the model.
        ''' </summary>
        Public ReadOnly Property HasMonetaryUnit As Boolean
            Get
                _VerifyNotDisposed()
                Return Me.MonetaryUnit IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' The typed getter and setter pair that all other unit properties copy. The getter hides
        ''' unknown-named units, and the setter swaps in a default for Nothing and tells the model
        ''' about changes between known units.
        ''' </summary>
        Public Property CountUnit As CountUnit
            Get
                _VerifyNotDisposed()
                Dim unit As UnitDefinitionBase = Nothing
                If _AllUnits.TryGetValue(UnitType.Count, unit) Then
                    ' A stored unit with an unknown name is reported as Nothing, so callers never
                    ' receive a placeholder. Enumeration still yields it.
                    If unit.IsUnitNameUnknown Then
                        unit = Nothing
                    Else
                        Return CType(unit, CountUnit)
                    End If
                End If
                Return Nothing
            End Get
            Set(value As CountUnit)
                _VerifyNotDisposed()
                ' Assigning Nothing puts a fresh default instance in the slot instead of removing
                ' the key, so the slot always exists afterwards. The model is not notified in this
                ' case.
                If value Is Nothing Then
                    value = New CountUnit
                Else
                    ' Notifies only when both sides are known. Example: an unknown slot given a
                    ' known unit just stores it; a known unit A replaced by a known unit B calls
                    ' ApplyUnitChange(A, B); a known A replaced by an unknown-named value stores
                    ' it silently.
                    If Not value.IsUnitNameUnknown AndAlso Me.CountUnit IsNot Nothing Then
                        ' Runs before the dictionary write, so if ApplyUnitChange throws, the slot
                        ' keeps the old unit.
                        _Base.ApplyUnitChange(CountUnit, value)
                    End If
                End If
                ' The indexer replaces the stored instance. The getter then returns this same
                ' object, or Nothing if its name is unknown.
                _AllUnits(UnitType.Count) = value
            End Set
        End Property

        Public Property LengthUnit As LengthUnit
            Get
                _VerifyNotDisposed()
                Dim unit As UnitDefinitionBase = Nothing
                If _AllUnits.TryGetValue(UnitType.Length, unit) Then
                    If unit.IsUnitNameUnknown Then
                        unit = Nothing
                    Else
                        Return CType(unit, LengthUnit)
                    End If
                End If
                Return Nothing
            End Get
            Set(value As LengthUnit)
                _VerifyNotDisposed()
                If value Is Nothing Then
                    value = New LengthUnit
                Else
                    ' Same rule as for CountUnit. The model hears of the change only when both the
                    ' current and the new length unit are known.
                    If Not value.IsUnitNameUnknown AndAlso Me.LengthUnit IsNot Nothing Then
                        _Base.ApplyUnitChange(LengthUnit, value)
                    End If
                End If
                _AllUnits(UnitType.Length) = value
            End Set
        End Property

        Public Property AreaUnit As AreaUnit
            Get
                _VerifyNotDisposed()
                Dim unit As UnitDefinitionBase = Nothing
                If _AllUnits.TryGetValue(UnitType.Area, unit) Then
                    If unit.IsUnitNameUnknown Then
                        unit = Nothing
                    Else
                        Return CType(unit, AreaUnit)
                    End If
                End If
                Return Nothing
            End Get
            Set(value As AreaUnit)
                _VerifyNotDisposed()
                If value Is Nothing Then
                    ' A Nothing value stores a new default AreaUnit, which clears the effective
                    ' area unit without notifying the model.
                    value = New AreaUnit
                Else
                    If Not value.IsUnitNameUnknown AndAlso Me.AreaUnit IsNot Nothing Then
                        _Base.ApplyUnitChange(AreaUnit, value)
                    End If
                End If
                _AllUnits(UnitType.Area) = value
            End Set
        End Property

        Public Property VolumeUnit As VolumeUnit
            Get
                _VerifyNotDisposed()
                Dim unit As UnitDefinitionBase = Nothing
                If _AllUnits.TryGetValue(UnitType.Volume, unit) Then
                    If unit.IsUnitNameUnknown Then
                        unit = Nothing
                    Else
                        Return CType(unit, VolumeUnit)
                    End If
                End If
                Return Nothing
            End Get
            Set(value As VolumeUnit)
                _VerifyNotDisposed()
                If value Is Nothing Then
                    value = New VolumeUnit
                Else
                    ' As for CountUnit, a first known volume unit is stored silently and only
                    ' later switches between known units reach the model.
                    If Not value.IsUnitNameUnknown AndAlso Me.VolumeUnit IsNot Nothing Then
                        _Base.ApplyUnitChange(VolumeUnit, value)
                    End If
                End If
                _AllUnits(UnitType.Volume) = value
            End Set
        End Property

        Public Property MassUnit As MassUnit
            Get
                _VerifyNotDisposed()
                Dim unit As UnitDefinitionBase = Nothing
                If _AllUnits.TryGetValue(UnitType.Mass, unit) Then
                    If unit.IsUnitNameUnknown Then
                        unit = Nothing
                    Else
                        Return CType(unit, MassUnit)
                    End If
                End If
                Return Nothing
            End Get
            Set(value As MassUnit)
                _VerifyNotDisposed()
                If value Is Nothing Then
                    ' Unlike most defaults, this one is built with an explicitly unknown name.
                    ' MassUnit therefore reads Nothing after a Nothing assignment.
                    value = New MassUnit(MassUnitName.Unknown)
                Else
                    ' The condition reads Me.MassUnit, which is Nothing after construction, so the
                    ' first known mass unit never triggers ApplyUnitChange.
                    If Not value.IsUnitNameUnknown AndAlso Me.MassUnit IsNot Nothing Then
                        _Base.ApplyUnitChange(MassUnit, value)
                    End If
                End If
                _AllUnits(UnitType.Mass) = value
            End Set
        End Property

        Public Property AngleUnit As AngleUnit
            Get
                _VerifyNotDisposed()
                Dim unit As UnitDefinitionBase = Nothing
                If _AllUnits.TryGetValue(UnitType.Angle, unit) Then
                    If unit.IsUnitNameUnknown Then
                        unit = Nothing
                    Else
                        Return CType(unit, AngleUnit)
                    End If
                End If
                Return Nothing
            End Get
            Set(value As AngleUnit)
                _VerifyNotDisposed()
                If value Is Nothing Then
                    value = New AngleUnit
                Else
                    If Not value.IsUnitNameUnknown AndAlso Me.AngleUnit IsNot Nothing Then
                        ' Old angle unit first, new one second, evaluated before the slot is
                        ' overwritten on the following lines.
                        _Base.ApplyUnitChange(AngleUnit, value)
                    End If
                End If
                _AllUnits(UnitType.Angle) = value
            End Set
        End Property

        Public Property TemperatureUnit As TemperatureUnit
            Get
                _VerifyNotDisposed()
                Dim unit As UnitDefinitionBase = Nothing
                If _AllUnits.TryGetValue(UnitType.Temperature, unit) Then
                    If unit.IsUnitNameUnknown Then
                        unit = Nothing
                    Else
                        Return CType(unit, TemperatureUnit)
                    End If
                End If
                Return Nothing
            End Get
            Set(value As TemperatureUnit)
                _VerifyNotDisposed()
                If value Is Nothing Then
                    value = New TemperatureUnit
                Else
                    ' Same rule as the other notifying setters: both the new and the current
                    ' temperature unit must be known.
                    If Not value.IsUnitNameUnknown AndAlso Me.TemperatureUnit IsNot Nothing Then
                        _Base.ApplyUnitChange(TemperatureUnit, value)
                    End If
                End If
                _AllUnits(UnitType.Temperature) = value
            End Set
        End Property
        Public Property TimeUnit As TimeUnit
            Get
                _VerifyNotDisposed()
                Dim unit As UnitDefinitionBase = Nothing
                If _AllUnits.TryGetValue(UnitType.Time, unit) Then
                    If unit.IsUnitNameUnknown Then
                        unit = Nothing
                    Else
                        Return CType(unit, TimeUnit)
                    End If
                End If
                Return Nothing
            End Get
            Set(value As TimeUnit)
                _VerifyNotDisposed()
                If value Is Nothing Then
                    value = New TimeUnit
                Else
                    ' The model is called with the current TimeUnit and the new value, before the
                    ' slot is written.
                    If Not value.IsUnitNameUnknown AndAlso Me.TimeUnit IsNot Nothing Then
                        _Base.ApplyUnitChange(TimeUnit, value)
                    End If
                End If
                _AllUnits(UnitType.Time) = value
            End Set
        End Property

        Public Property PowerUnit As PowerUnit
            Get
                _VerifyNotDisposed()
                Dim unit As UnitDefinitionBase = Nothing
                If _AllUnits.TryGetValue(UnitType.Power, unit) Then
                    If unit.IsUnitNameUnknown Then
                        unit = Nothing
                    Else
                        Return CType(unit, PowerUnit)
                    End If
                End If
                Return Nothing
            End Get
            Set(value As PowerUnit)
                _VerifyNotDisposed()
                If value Is Nothing Then
                    value = New PowerUnit
                Else
                    ' Same pattern: the notification for power fires only between two known units.
                    If Not value.IsUnitNameUnknown AndAlso Me.PowerUnit IsNot Nothing Then
                        _Base.ApplyUnitChange(PowerUnit, value)
                    End If
                End If
                _AllUnits(UnitType.Power) = value
            End Set
        End Property

        Public Property PressureUnit As PressureUnit
            Get
                _VerifyNotDisposed()
                Dim unit As UnitDefinitionBase = Nothing
                If _AllUnits.TryGetValue(UnitType.Pressure, unit) Then
                    If unit.IsUnitNameUnknown Then
                        unit = Nothing
                    Else
                        Return CType(unit, PressureUnit)
                    End If
                End If
                Return Nothing
            End Get
            Set(value As PressureUnit)
                _VerifyNotDisposed()
                If value Is Nothing Then
                    value = New PressureUnit
                Else
                    ' As with the other quantities, an unknown-named pressure value is stored
                    ' without notifying the model.
                    If Not value.IsUnitNameUnknown AndAlso Me.PressureUnit IsNot Nothing Then
                        _Base.ApplyUnitChange(PressureUnit, value)
                    End If
                End If
                _AllUnits(UnitType.Pressure) = value
            End Set
        End Property
        Public Property SoundPressureUnit As SoundPressureUnit
            Get
                _VerifyNotDisposed()
                Dim unit As UnitDefinitionBase = Nothing
                If _AllUnits.TryGetValue(UnitType.SoundPressure, unit) Then
                    If unit.IsUnitNameUnknown Then
                        unit = Nothing
                    Else
                        Return CType(unit, SoundPressureUnit)
                    End If
                End If
                Return Nothing
            End Get
            Set(value As SoundPressureUnit)
                _VerifyNotDisposed()
                If value Is Nothing Then
                    value = New SoundPressureUnit
                Else
                    ' Same known-to-known rule as above, applied to sound pressure.
                    If Not value.IsUnitNameUnknown AndAlso Me.SoundPressureUnit IsNot Nothing Then
                        _Base.ApplyUnitChange(SoundPressureUnit, value)
                    End If
                End If
                _AllUnits(UnitType.SoundPressure) = value
            End Set
        End Property
        Public Property ForceUnit As ForceUnit
            Get
                _VerifyNotDisposed()
                Dim unit As UnitDefinitionBase = Nothing
                If _AllUnits.TryGetValue(UnitType.Force, unit) Then
                    If unit.IsUnitNameUnknown Then
                        unit = Nothing
                    Else
                        Return CType(unit, ForceUnit)
                    End If
                End If
                Return Nothing
            End Get
            Set(value As ForceUnit)
                _VerifyNotDisposed()
                If value Is Nothing Then
                    value = New ForceUnit
                Else
                    ' Force follows the same notify-then-store order, so a failing ApplyUnitChange
                    ' leaves the old force unit in place.
                    If Not value.IsUnitNameUnknown AndAlso Me.ForceUnit IsNot Nothing Then
                        _Base.ApplyUnitChange(ForceUnit, value)
                    End If
                End If
                _AllUnits(UnitType.Force) = value
            End Set
        End Property


        Public Property ElectricCurrentUnit As ElectricCurrentUnit
            Get
                _VerifyNotDisposed()
                Dim unit As UnitDefinitionBase = Nothing
                If _AllUnits.TryGetValue(UnitType.ElectricCurrent, unit) Then
                    If unit.IsUnitNameUnknown Then
                        unit = Nothing
                    Else
                        Return CType(unit, ElectricCurrentUnit)
                    End If
                End If
                Return Nothing
            End Get
            Set(value As ElectricCurrentUnit)
                _VerifyNotDisposed()
                If value Is Nothing Then
                    value = New ElectricCurrentUnit
                Else
                    ' Same rule as CountUnit, applied to electric current.
                    If Not value.IsUnitNameUnknown AndAlso Me.ElectricCurrentUnit IsNot Nothing Then
                        _Base.ApplyUnitChange(ElectricCurrentUnit, value)
                    End If
                End If
                _AllUnits(UnitType.ElectricCurrent) = value
            End Set
        End Property
        Public Property ElectricVoltageUnit As ElectricVoltageUnit
            Get
                _VerifyNotDisposed()
                Dim unit As UnitDefinitionBase = Nothing
                ' Before the first assignment this lookup fails because no voltage slot was
                ' seeded, so the getter returns Nothing.
                If _AllUnits.TryGetValue(UnitType.ElectricVoltage, unit) Then
                    If unit.IsUnitNameUnknown Then
                        unit = Nothing
                    Else
                        Return CType(unit, ElectricVoltageUnit)
                    End If
                End If
                Return Nothing
            End Get
            Set(value As ElectricVoltageUnit)
                _VerifyNotDisposed()
                If value Is Nothing Then
                    value = New ElectricVoltageUnit
                Else
                    ' On first assignment Me.ElectricVoltageUnit is Nothing, so no notification
                    ' happens. The indexer on the next lines then creates the voltage slot.
                    If Not value.IsUnitNameUnknown AndAlso Me.ElectricVoltageUnit IsNot Nothing Then
                        _Base.ApplyUnitChange(ElectricVoltageUnit, value)
                    End If
                End If
                _AllUnits(UnitType.ElectricVoltage) = value
            End Set
        End Property
        Public Property MonetaryUnit As MonetaryUnit
            Get
                _VerifyNotDisposed()
                Dim unit As UnitDefinitionBase = Nothing
                If _AllUnits.TryGetValue(UnitType.Monetary, unit) Then
                    If unit.IsUnitNameUnknown Then
                        unit = Nothing
                    Else
                        Return CType(unit, MonetaryUnit)
                    End If
                End If
                Return Nothing
            End Get
            Set(value As MonetaryUnit)
                _VerifyNotDisposed()
                ' This setter never calls ApplyUnitChange. A change between two known monetary
                ' units is stored without the model being told.
                If value Is Nothing Then
                    value = New MonetaryUnit
                End If
                _AllUnits(UnitType.Monetary) = value
            End Set
        End Property
        Public Property ThermalTransmittanceUnit As ThermalTransmittanceUnit
            Get
                _VerifyNotDisposed()
                Dim unit As UnitDefinitionBase = Nothing
                If _AllUnits.TryGetValue(UnitType.ThermalTransmittance, unit) Then
                    If unit.IsUnitNameUnknown Then
                        unit = Nothing
                    Else
                        Return CType(unit, ThermalTransmittanceUnit)
                    End If
                End If
                Return Nothing
            End Get
            Set(value As ThermalTransmittanceUnit)
                _VerifyNotDisposed()
                If value Is Nothing Then
                    ' Like MonetaryUnit, thermal transmittance changes are stored without calling
                    ' ApplyUnitChange. Only the Nothing-to-default substitution applies.
                    value = New ThermalTransmittanceUnit
                End If
                _AllUnits(UnitType.ThermalTransmittance) = value
            End Set
        End Property
        Public Property LinearVelocityUnit As LinearVelocityUnit
            Get
                _VerifyNotDisposed()
                Dim unit As UnitDefinitionBase = Nothing
                If _AllUnits.TryGetValue(UnitType.LinearVelocity, unit) Then
                    If unit.IsUnitNameUnknown Then
                        unit = Nothing
                    Else
                        Return CType(unit, LinearVelocityUnit)
                    End If
                End If
                Return Nothing
            End Get
            Set(value As LinearVelocityUnit)
                _VerifyNotDisposed()
                If value Is Nothing Then
                    ' No model notification here either. A Nothing value becomes a new default
                    ' LinearVelocityUnit.
                    value = New LinearVelocityUnit
                End If
                _AllUnits(UnitType.LinearVelocity) = value
            End Set
        End Property
        Public Property VolumetricFlowrateUnit As VolumetricFlowrateUnit
            Get
                _VerifyNotDisposed()
                Dim unit As UnitDefinitionBase = Nothing
                If _AllUnits.TryGetValue(UnitType.VolumetricFlowrate, unit) Then
                    If unit.IsUnitNameUnknown Then
                        unit = Nothing
                    Else
                        Return CType(unit, VolumetricFlowrateUnit)
                    End If
                End If
                Return Nothing
            End Get
            Set(value As VolumetricFlowrateUnit)
                _VerifyNotDisposed()
                If value Is Nothing Then
                    ' Stored directly, with no ApplyUnitChange call, whatever the old and new
                    ' names are.
                    value = New VolumetricFlowrateUnit
                End If
                _AllUnits(UnitType.VolumetricFlowrate) = value
            End Set
        End Property

        ''' <summary>
        ''' Yields every stored instance, including unknown-named placeholders that the getters
        ''' hide. The voltage slot is included only after it has been assigned. Dictionary value
        ''' order is not a defined order, so callers should not rely on it.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator(Of UnitDefinitionBase) Implements IEnumerable(Of UnitDefinitionBase).GetEnumerator
            Return _AllUnits.Values.GetEnumerator
        End Function

        ''' <summary>
        ''' Non-generic IEnumerable entry point. It forwards to the typed enumerator so both paths
        ''' yield the same sequence.
        ''' </summary>
        Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

#Region " IDisposable "

        ''' <summary>
        ''' Friend, so only code in this assembly can dispose. Repeat calls do nothing because of
        ''' the IsDisposed test.
        ''' </summary>
        Friend Sub Dispose()
            If Not IsDisposed Then
                If _AllUnits IsNot Nothing Then
                    ' The dictionary is cleared before the reference is dropped, so anyone else
                    ' holding it also sees it empty.
                    _AllUnits.Clear()
                    _AllUnits = Nothing
                End If
                ' Dropping the model reference means no later path can reach ApplyUnitChange.
                _Base = Nothing
                _IsDisposed = True
            End If
        End Sub

        ''' <summary>
        ''' Public so callers can test the state before using the members that call
        ''' _VerifyNotDisposed.
        ''' </summary>
        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return _IsDisposed
            End Get
        End Property
        ''' <summary>
        ''' Called first by the getters, setters and lookups, so they throw before touching
        ''' _AllUnits, which is Nothing after Dispose. The exception message is the runtime type's
        ''' full name.
        ''' </summary>
        Private Sub _VerifyNotDisposed()
            If IsDisposed Then
                Throw New ObjectDisposedException(Me.GetType.FullName)
            End If
        End Sub

#End Region

    End Class
End Namespace
