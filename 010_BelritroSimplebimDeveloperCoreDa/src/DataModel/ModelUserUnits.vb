' Picks, for each kind of measurement unit, which unit definition the model should present. An
' application-wide user unit from Application.UnitUtility wins, then the parent model's own unit,
' and otherwise a newly constructed default. Each kind has a value property and a Boolean property
' that is True when either of the first two sources exists, so callers can tell a real unit from
' the default fallback. GetUserUnitResolved maps a UnitType value to the matching value property.
' Nothing is cached, so every call re-reads the shared application settings and the parent's
' Units, and after Dispose every member except IsDisposed throws ObjectDisposedException.
Imports Belritro.Simplebim.Developer.Core.Units

Namespace DataModel

    ''' <summary>
    ''' Holds no units of its own; its only state is a reference to the parent model and a disposed
    ''' flag, and every lookup delegates to Application.UnitUtility or to the parent's Units.
    ''' </summary>
    Public NotInheritable Class ModelUserUnits


#Region " Construction "
        ''' <summary>
        ''' Creates a new ModelUserUnits
        ''' </summary>
        ''' <param name="parent">Parent project that own the UserUnits instance</param>
        ''' <remarks> 
        ''' UserUnits objects are created automatically when the project is created.
        ''' </remarks>
        Friend Sub New(ByVal parent As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model)
            ' The parent is stored without a check, so it must not be Nothing: every resolved
            ' property reads parent.Units whenever the application has no unit of that kind.
            MyBase.New()
            _parentProject = parent
        End Sub


        ''' <summary>
        ''' Maps a user unit type to the matching resolved unit property. The result is Nothing for
        ''' any unlisted type.
        ''' </summary>
        Public Function GetUserUnitResolved(ByVal unitType As Units.UnitType) As Belritro.Simplebim.Developer.Core.Units.UnitDefinitionBase

            ' Checked here as well as in each property because the Case Else branch calls no
            ' property, so without it a disposed instance would quietly return Nothing for
            ' unlisted types instead of throwing.
            Me.ThrowIfDisposed()
            ' Each case returns the strongly typed property widened to UnitDefinitionBase. For
            ' example, UnitType.Length yields UserLengthUnitResolved, which is never Nothing
            ' because it falls back to a new LengthUnit. A Nothing result therefore only means the
            ' type is unlisted, not that no unit is configured; use the HasResolved properties to
            ' detect that.
            Select Case unitType
                Case Belritro.Simplebim.Developer.Core.Units.UnitType.Length
                    Return Me.UserLengthUnitResolved
                Case Belritro.Simplebim.Developer.Core.Units.UnitType.Angle
                    Return Me.UserAngleUnitResolved
                Case Belritro.Simplebim.Developer.Core.Units.UnitType.Mass
                    Return Me.UserMassUnitResolved
                Case Belritro.Simplebim.Developer.Core.Units.UnitType.LinearVelocity
                    Return Me.UserLinearVelocityUnitResolved
                Case Belritro.Simplebim.Developer.Core.Units.UnitType.Temperature
                    Return Me.UserTemperatureUnitResolved
                Case Belritro.Simplebim.Developer.Core.Units.UnitType.Monetary
                    Return Me.UserMonetaryUnitResolved
                Case Belritro.Simplebim.Developer.Core.Units.UnitType.Time
                    Return Me.UserTimeUnitResolved
                Case Belritro.Simplebim.Developer.Core.Units.UnitType.ElectricCurrent
                    Return Me.UserElectricCurrentUnitResolved
                Case Belritro.Simplebim.Developer.Core.Units.UnitType.ElectricVoltage
                    Return Me.UserElectricVoltageUnitResolved
                Case Belritro.Simplebim.Developer.Core.Units.UnitType.VolumetricFlowrate
                    Return Me.UserVolumetricFlowrateUnitResolved
                Case Belritro.Simplebim.Developer.Core.Units.UnitType.Volume
                    Return Me.UserVolumeUnitResolved
                Case Belritro.Simplebim.Developer.Core.Units.UnitType.Power
                    Return Me.UserPowerUnitResolved
                Case Belritro.Simplebim.Developer.Core.Units.UnitType.Pressure
                    Return Me.UserPressureUnitResolved
                Case Belritro.Simplebim.Developer.Core.Units.UnitType.SoundPressure
                    Return Me.UserSoundPressureUnitResolved
                Case Belritro.Simplebim.Developer.Core.Units.UnitType.Force
                    Return Me.UserForceUnitResolved
                Case Belritro.Simplebim.Developer.Core.Units.UnitType.Area
                    Return Me.UserAreaUnitResolved
                Case Belritro.Simplebim.Developer.Core.Units.UnitType.ThermalTransmittance
                    Return Me.UserThermalTransmittanceUnitResolved
                Case Belritro.Simplebim.Developer.Core.Units.UnitType.Count
                    Return Me.UserCountUnitResolved
                ' Any other unit type yields Nothing, so
                ' callers of this method must handle a Nothing result.
                Case Else
                    Return Nothing
            End Select

        End Function

#Region "User IfcCount Unit Resolved"

        ''' <summary>
        ''' Resolution order: if the application has a user count unit, return it; else if the model
        ''' defines one, return that; else return a new default. Example: with no application unit
        ''' but a model count unit, the second branch returns the model's unit.
        ''' </summary>
        Public ReadOnly Property UserCountUnitResolved() As CountUnit
            Get
                Me.ThrowIfDisposed()
                ' The application-level setting is checked first, so a user preference always
                ' overrides the unit stored in the model.
                If Application.UnitUtility.HasUserCountUnit Then
                    Return Application.UnitUtility.UserCountUnit
                ElseIf Me._parentProject.Units.HasCountUnit Then
                    Return Me._parentProject.Units.CountUnit
                End If
                ' A new instance is built on every call, so two calls that both reach this
                ' fallback return different objects; compare by value or check
                ' HasResolvedUserCountUnit instead of comparing references.
                Return New CountUnit
            End Get
        End Property

        ''' <summary>
        ''' True exactly when UserCountUnitResolved returns one of the first two sources rather than
        ''' the default; OrElse short-circuits, so the parent's Units are not read when the
        ''' application already has a unit.
        ''' </summary>
        Public ReadOnly Property HasResolvedUserCountUnit() As Boolean
            Get
                Me.ThrowIfDisposed()
                Return Application.UnitUtility.HasUserCountUnit OrElse Me._parentProject.Units.HasCountUnit
            End Get
        End Property

#End Region

#Region "User Length Unit Resolved"

        ''' <summary>
        ''' Same three-step order as the count unit: application length unit, then model length
        ''' unit, then a new LengthUnit.
        ''' </summary>
        Public ReadOnly Property UserLengthUnitResolved() As LengthUnit
            Get
                Me.ThrowIfDisposed()
                If Application.UnitUtility.HasUserLengthUnit Then
                    Return Application.UnitUtility.UserLengthUnit
                ElseIf Me._parentProject.Units.HasLengthUnit Then
                    Return Me._parentProject.Units.LengthUnit
                End If
                Return New LengthUnit
            End Get
        End Property

        ''' <summary>
        ''' Lets callers distinguish a configured length unit from the default LengthUnit that
        ''' UserLengthUnitResolved builds when neither source has one.
        ''' </summary>
        Public ReadOnly Property HasResolvedUserLengthUnit() As Boolean
            Get
                Me.ThrowIfDisposed()
                Return Application.UnitUtility.HasUserLengthUnit OrElse Me._parentProject.Units.HasLengthUnit
            End Get
        End Property

#End Region

#Region "User Area Unit Resolved"

        ''' <summary>
        ''' Application area unit first, then the model's, then a new AreaUnit; the fallback is a
        ''' fresh object on each call.
        ''' </summary>
        Public ReadOnly Property UserAreaUnitResolved() As AreaUnit
            Get
                Me.ThrowIfDisposed()
                If Application.UnitUtility.HasUserAreaUnit Then
                    Return Application.UnitUtility.UserAreaUnit
                ElseIf Me._parentProject.Units.HasAreaUnit Then
                    Return Me._parentProject.Units.AreaUnit
                End If
                Return New AreaUnit
            End Get
        End Property

        ''' <summary>
        ''' False means UserAreaUnitResolved is returning its default AreaUnit.
        ''' </summary>
        Public ReadOnly Property HasResolvedUserAreaUnit() As Boolean
            Get
                Me.ThrowIfDisposed()
                Return Application.UnitUtility.HasUserAreaUnit OrElse Me._parentProject.Units.HasAreaUnit
            End Get
        End Property

#End Region

#Region "User Volume Unit Resolved"

        ''' <summary>
        ''' Application volume unit first, then the model's, then a new VolumeUnit.
        ''' </summary>
        Public ReadOnly Property UserVolumeUnitResolved() As VolumeUnit
            Get
                Me.ThrowIfDisposed()
                If Application.UnitUtility.HasUserVolumeUnit Then
                    Return Application.UnitUtility.UserVolumeUnit
                ElseIf Me._parentProject.Units.HasVolumeUnit Then
                    Return Me._parentProject.Units.VolumeUnit
                End If
                Return New VolumeUnit
            End Get
        End Property

        ''' <summary>
        ''' Mirrors the two conditions in UserVolumeUnitResolved, so the two must be changed
        ''' together if the resolution order changes.
        ''' </summary>
        Public ReadOnly Property HasResolvedUserVolumeUnit() As Boolean
            Get
                Me.ThrowIfDisposed()
                Return Application.UnitUtility.HasUserVolumeUnit OrElse Me._parentProject.Units.HasVolumeUnit
            End Get
        End Property

#End Region

#Region "User Mass Unit Resolved"

        ''' <summary>
        ''' Application mass unit first, then the model's, then a default.
        ''' </summary>
        Public ReadOnly Property UserMassUnitResolved() As MassUnit
            Get
                Me.ThrowIfDisposed()
                If Application.UnitUtility.HasUserMassUnit Then
                    Return Application.UnitUtility.UserMassUnit
                ElseIf Me._parentProject.Units.HasMassUnit Then
                    Return Me._parentProject.Units.MassUnit
                End If
                ' Unlike the other kinds, the mass fallback is constructed with an explicit
                ' MassUnitName.Unknown argument rather than a parameterless constructor.
                Return New MassUnit(MassUnitName.Unknown)
            End Get
        End Property

        ''' <summary>
        ''' True when either source supplies a mass unit, i.e. when UserMassUnitResolved is not the
        ''' Unknown-named default.
        ''' </summary>
        Public ReadOnly Property HasResolvedUserMassUnit() As Boolean
            Get
                Me.ThrowIfDisposed()
                Return Application.UnitUtility.HasUserMassUnit OrElse Me._parentProject.Units.HasMassUnit
            End Get
        End Property

#End Region

#Region "User Angle Unit Resolved"

        ''' <summary>
        ''' Application angle unit first, then the model's, then a new AngleUnit.
        ''' </summary>
        Public ReadOnly Property UserAngleUnitResolved() As AngleUnit
            Get
                Me.ThrowIfDisposed()
                If Application.UnitUtility.HasUserAngleUnit Then
                    Return Application.UnitUtility.UserAngleUnit
                ElseIf Me._parentProject.Units.HasAngleUnit Then
                    Return Me._parentProject.Units.AngleUnit
                End If
                Return New AngleUnit
            End Get
        End Property

        ''' <summary>
        ''' Reports whether UserAngleUnitResolved comes from a real source rather than the default
        ''' AngleUnit.
        ''' </summary>
        Public ReadOnly Property HasResolvedUserAngleUnit() As Boolean
            Get
                Me.ThrowIfDisposed()
                Return Application.UnitUtility.HasUserAngleUnit OrElse Me._parentProject.Units.HasAngleUnit
            End Get
        End Property

#End Region

#Region "User Temperature Unit Resolved"

        ''' <summary>
        ''' Application temperature unit first, then the model's, then a new TemperatureUnit.
        ''' </summary>
        Public ReadOnly Property UserTemperatureUnitResolved() As TemperatureUnit
            Get
                Me.ThrowIfDisposed()
                If Application.UnitUtility.HasUserTemperatureUnit Then
                    Return Application.UnitUtility.UserTemperatureUnit
                ElseIf Me._parentProject.Units.HasTemperatureUnit Then
                    Return Me._parentProject.Units.TemperatureUnit
                End If
                Return New TemperatureUnit
            End Get
        End Property

        ''' <summary>
        ''' Matches the first two branches of UserTemperatureUnitResolved.
        ''' </summary>
        Public ReadOnly Property HasResolvedUserTemperatureUnit() As Boolean
            Get
                Me.ThrowIfDisposed()
                Return Application.UnitUtility.HasUserTemperatureUnit OrElse Me._parentProject.Units.HasTemperatureUnit
            End Get
        End Property

#End Region

#Region "User Time Unit Resolved"

        ''' <summary>
        ''' Application time unit first, then the model's, then a new TimeUnit.
        ''' </summary>
        Public ReadOnly Property UserTimeUnitResolved() As TimeUnit
            Get
                Me.ThrowIfDisposed()
                If Application.UnitUtility.HasUserTimeUnit Then
                    Return Application.UnitUtility.UserTimeUnit
                ElseIf Me._parentProject.Units.HasTimeUnit Then
                    Return Me._parentProject.Units.TimeUnit
                End If
                Return New TimeUnit
            End Get
        End Property

        ''' <summary>
        ''' False means UserTimeUnitResolved is returning a newly built default.
        ''' </summary>
        Public ReadOnly Property HasResolvedUserTimeUnit() As Boolean
            Get
                Me.ThrowIfDisposed()
                Return Application.UnitUtility.HasUserTimeUnit OrElse Me._parentProject.Units.HasTimeUnit
            End Get
        End Property

#End Region

#Region "User Power Unit Resolved"

        ''' <summary>
        ''' Declared before its value property here; the order of declaration has no effect, and the
        ''' condition still mirrors UserPowerUnitResolved.
        ''' </summary>
        Public ReadOnly Property HasResolvedUserPowerUnit() As Boolean
            Get
                Me.ThrowIfDisposed()
                Return Application.UnitUtility.HasUserPowerUnit OrElse Me._parentProject.Units.HasPowerUnit
            End Get
        End Property

        ''' <summary>
        ''' Application power unit first, then the model's, then a new PowerUnit.
        ''' </summary>
        Public ReadOnly Property UserPowerUnitResolved() As PowerUnit
            Get
                Me.ThrowIfDisposed()
                If Application.UnitUtility.HasUserPowerUnit Then
                    Return Application.UnitUtility.UserPowerUnit
                ElseIf Me._parentProject.Units.HasPowerUnit Then
                    Return Me._parentProject.Units.PowerUnit
                End If
                Return New PowerUnit
            End Get
        End Property

#End Region

#Region "User Pressure Unit Resolved"

        ''' <summary>
        ''' True when UserPressureUnitResolved would return the application or model pressure unit.
        ''' </summary>
        Public ReadOnly Property HasResolvedUserPressureUnit() As Boolean
            Get
                Me.ThrowIfDisposed()
                Return Application.UnitUtility.HasUserPressureUnit OrElse Me._parentProject.Units.HasPressureUnit
            End Get
        End Property

        ''' <summary>
        ''' Application pressure unit first, then the model's, then a new PressureUnit.
        ''' </summary>
        Public ReadOnly Property UserPressureUnitResolved() As PressureUnit
            Get
                Me.ThrowIfDisposed()
                If Application.UnitUtility.HasUserPressureUnit Then
                    Return Application.UnitUtility.UserPressureUnit
                ElseIf Me._parentProject.Units.HasPressureUnit Then
                    Return Me._parentProject.Units.PressureUnit
                End If
                Return New PressureUnit
            End Get
        End Property

#End Region

#Region "User Sound Pressure Unit Resolved"

        ''' <summary>
        ''' Application sound pressure unit first, then the model's, then a new SoundPressureUnit.
        ''' </summary>
        Public ReadOnly Property UserSoundPressureUnitResolved() As SoundPressureUnit
            Get
                Me.ThrowIfDisposed()
                If Application.UnitUtility.HasUserSoundPressureUnit Then
                    Return Application.UnitUtility.UserSoundPressureUnit
                ElseIf Me._parentProject.Units.HasSoundPressureUnit Then
                    Return Me._parentProject.Units.SoundPressureUnit
                End If
                Return New SoundPressureUnit
            End Get
        End Property

        ''' <summary>
        ''' Mirrors the two conditions of UserSoundPressureUnitResolved.
        ''' </summary>
        Public ReadOnly Property HasResolvedUserSoundPressureUnit() As Boolean
            Get
                Me.ThrowIfDisposed()
                Return Application.UnitUtility.HasUserSoundPressureUnit OrElse Me._parentProject.Units.HasSoundPressureUnit
            End Get
        End Property

#End Region

#Region "User Force Unit Resolved"

        ''' <summary>
        ''' True when UserForceUnitResolved does not fall back to its default.
        ''' </summary>
        Public ReadOnly Property HasResolvedUserForceUnit() As Boolean
            Get
                Me.ThrowIfDisposed()
                Return Application.UnitUtility.HasUserForceUnit OrElse Me._parentProject.Units.HasForceUnit
            End Get
        End Property

        ''' <summary>
        ''' Application force unit first, then the model's, then a new ForceUnit.
        ''' </summary>
        Public ReadOnly Property UserForceUnitResolved() As ForceUnit
            Get
                Me.ThrowIfDisposed()
                If Application.UnitUtility.HasUserForceUnit Then
                    Return Application.UnitUtility.UserForceUnit
                ElseIf Me._parentProject.Units.HasForceUnit Then
                    Return Me._parentProject.Units.ForceUnit
                End If
                Return New ForceUnit
            End Get
        End Property

#End Region

#Region "User Electric Current Unit Resolved"

        ''' <summary>
        ''' True when UserElectricCurrentUnitResolved does not fall back to its default.
        ''' </summary>
        Public ReadOnly Property HasResolvedUserElectricCurrentUnit() As Boolean
            Get
                Me.ThrowIfDisposed()
                Return Application.UnitUtility.HasUserElectricCurrentUnit OrElse Me._parentProject.Units.HasElectricCurrentUnit
            End Get
        End Property

        ''' <summary>
        ''' Application electric current unit first, then the model's, then a new
        ''' ElectricCurrentUnit.
        ''' </summary>
        Public ReadOnly Property UserElectricCurrentUnitResolved() As ElectricCurrentUnit
            Get
                Me.ThrowIfDisposed()
                If Application.UnitUtility.HasUserElectricCurrentUnit Then
                    Return Application.UnitUtility.UserElectricCurrentUnit
                ElseIf Me._parentProject.Units.HasElectricCurrentUnit Then
                    Return Me._parentProject.Units.ElectricCurrentUnit
                End If
                Return New ElectricCurrentUnit
            End Get
        End Property

#End Region

#Region "User Electric Voltage Unit Resolved"

        ''' <summary>
        ''' True when UserElectricVoltageUnitResolved does not fall back to its default.
        ''' </summary>
        Public ReadOnly Property HasResolvedUserElectricVoltageUnit() As Boolean
            Get
                Me.ThrowIfDisposed()
                Return Application.UnitUtility.HasUserElectricVoltageUnit OrElse Me._parentProject.Units.HasElectricVoltageUnit
            End Get
        End Property

        ''' <summary>
        ''' Application electric voltage unit first, then the model's, then a new
        ''' ElectricVoltageUnit.
        ''' </summary>
        Public ReadOnly Property UserElectricVoltageUnitResolved() As ElectricVoltageUnit
            Get
                Me.ThrowIfDisposed()
                If Application.UnitUtility.HasUserElectricVoltageUnit Then
                    Return Application.UnitUtility.UserElectricVoltageUnit
                ElseIf Me._parentProject.Units.HasElectricVoltageUnit Then
                    Return Me._parentProject.Units.ElectricVoltageUnit
                End If
                Return New ElectricVoltageUnit
            End Get
        End Property

#End Region

#Region "User Monetary Unit Resolved"

        ''' <summary>
        ''' True when UserMonetaryUnitResolved does not fall back to its default.
        ''' </summary>
        Public ReadOnly Property HasResolvedUserMonetaryUnit() As Boolean
            Get
                Me.ThrowIfDisposed()
                Return Application.UnitUtility.HasUserMonetaryUnit OrElse Me._parentProject.Units.HasMonetaryUnit
            End Get
        End Property

        ''' <summary>
        ''' Application monetary unit first, then the model's, then a new MonetaryUnit.
        ''' </summary>
        Public ReadOnly Property UserMonetaryUnitResolved() As MonetaryUnit
            Get
                Me.ThrowIfDisposed()
                If Application.UnitUtility.HasUserMonetaryUnit Then
                    Return Application.UnitUtility.UserMonetaryUnit
                ElseIf Me._parentProject.Units.HasMonetaryUnit Then
                    Return Me._parentProject.Units.MonetaryUnit
                End If
                Return New MonetaryUnit
            End Get
        End Property

#End Region

#Region "User Thermal Transmittance Unit Resolved"

        ''' <summary>
        ''' Application thermal transmittance unit first, then the model's, then a new
        ''' ThermalTransmittanceUnit.
        ''' </summary>
        Public ReadOnly Property UserThermalTransmittanceUnitResolved() As ThermalTransmittanceUnit
            Get
                Me.ThrowIfDisposed()
                If Application.UnitUtility.HasUserThermalTransmittanceUnit Then
                    Return Application.UnitUtility.UserThermalTransmittanceUnit
                ElseIf Me._parentProject.Units.HasThermalTransmittanceUnit Then
                    Return Me._parentProject.Units.ThermalTransmittanceUnit
                End If
                Return New ThermalTransmittanceUnit
            End Get
        End Property

        ''' <summary>
        ''' Mirrors the two conditions of UserThermalTransmittanceUnitResolved.
        ''' </summary>
        Public ReadOnly Property HasResolvedUserThermalTransmittanceUnit() As Boolean
            Get
                Me.ThrowIfDisposed()
                Return Application.UnitUtility.HasUserThermalTransmittanceUnit OrElse Me._parentProject.Units.HasThermalTransmittanceUnit
            End Get
        End Property

#End Region

#Region "User Linear Velocity Unit Resolved"

        ''' <summary>
        ''' Application linear velocity unit first, then the model's, then a new LinearVelocityUnit.
        ''' </summary>
        Public ReadOnly Property UserLinearVelocityUnitResolved() As LinearVelocityUnit
            Get
                Me.ThrowIfDisposed()
                If Application.UnitUtility.HasUserLinearVelocityUnit Then
                    Return Application.UnitUtility.UserLinearVelocityUnit
                ElseIf Me._parentProject.Units.HasLinearVelocityUnit Then
                    Return Me._parentProject.Units.LinearVelocityUnit
                End If
                Return New LinearVelocityUnit
            End Get
        End Property

        ''' <summary>
        ''' True when UserLinearVelocityUnitResolved does not fall back to its default.
        ''' </summary>
        Public ReadOnly Property HasResolvedUserLinearVelocityUnit() As Boolean
            Get
                Me.ThrowIfDisposed()
                Return Application.UnitUtility.HasUserLinearVelocityUnit OrElse Me._parentProject.Units.HasLinearVelocityUnit
            End Get
        End Property

#End Region

#Region "User Volumetric Flowrate Unit Resolved"

        ''' <summary>
        ''' Application volumetric flowrate unit first, then the model's, then a new
        ''' VolumetricFlowrateUnit.
        ''' </summary>
        Public ReadOnly Property UserVolumetricFlowrateUnitResolved() As VolumetricFlowrateUnit
            Get
                Me.ThrowIfDisposed()
                If Application.UnitUtility.HasUserVolumetricFlowrateUnit Then
                    Return Application.UnitUtility.UserVolumetricFlowrateUnit
                ElseIf Me._parentProject.Units.HasVolumetricFlowrateUnit Then
                    Return Me._parentProject.Units.VolumetricFlowrateUnit
                End If
                Return New VolumetricFlowrateUnit
            End Get
        End Property

        ''' <summary>
        ''' True when UserVolumetricFlowrateUnitResolved does not fall back to its default.
        ''' </summary>
        Public ReadOnly Property HasResolvedUserVolumetricFlowrateUnit() As Boolean
            Get
                Me.ThrowIfDisposed()
                Return Application.UnitUtility.HasUserVolumetricFlowrateUnit OrElse Me._parentProject.Units.HasVolumetricFlowrateUnit
            End Get
        End Property

#End Region

#End Region

#Region "ModelObjectBase"

        ''' <summary>
        ''' Friend, so only code in the same assembly can dispose the instance. It drops the parent
        ''' reference so this object no longer keeps the model reachable, and marks the instance
        ''' unusable.
        ''' </summary>
        Friend Sub Dispose()
            ' Makes repeated calls harmless: a second Dispose does nothing.
            If Me.IsDisposed Then Return
            ' After this, any getter that skipped ThrowIfDisposed would fail on a Nothing parent,
            ' which is why every public member checks the flag first.
            Me._parentProject = Nothing
            Me._disposed = True
        End Sub

        ''' <summary>
        ''' Gets whether this object has been disposed. 
        ''' Any subsequent method calls on this object or setting of properties is illegal. 
        ''' </summary>
        Public ReadOnly Property IsDisposed As Boolean
            Get
                ' Reads the flag only; it never throws, so callers can test it safely after
                ' Dispose.
                Return Me._disposed
            End Get
        End Property

        Private Sub ThrowIfDisposed()
            ' Uses the runtime type's full name as the object name in the exception, and is called
            ' at the top of every public member except IsDisposed.
            If Me.IsDisposed Then Throw New ObjectDisposedException(Me.GetType().FullName)
        End Sub

#End Region

#Region "Filds"

        ''' <summary>
        ''' The only link to the model's Units; set once by the constructor and set to Nothing by
        ''' Dispose.
        ''' </summary>
        Private _parentProject As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model
        ''' <summary>
        ''' Starts False and is only ever set to True by Dispose; nothing resets it.
        ''' </summary>
        Private _disposed As Boolean

#End Region

    End Class

End Namespace
