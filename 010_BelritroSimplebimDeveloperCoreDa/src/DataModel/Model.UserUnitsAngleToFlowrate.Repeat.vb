' Works out which user display unit applies to this model for each physical quantity by layering
' the application-wide user setting over the model's own user setting. Each Resolved property and
' each HasResolved partner follows the same order: call SetDefaultUnits, check
' ApplicationSettings.Current, then check the model's own Has flag. When present, the application
' setting wins, and the model value is only a fallback. When neither is set, a placeholder unit is
' returned rather than Nothing, and the HasResolved properties let callers tell that placeholder
' from a real choice.
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.simplebim.Developer.Core.Units

Namespace DataModel
Partial Public NotInheritable Class Model
    Implements IDisposable
    Implements IWithAppearance3D

    Implements IComparable(Of Model)

    ''' <summary>
    ''' Example: if the application settings hold no angle unit but the model's HasUserAngleUnit is
    ''' True, the first check fails, the second is skipped, and the model's UserAngleUnit is
    ''' returned. If the application does hold one, the model's value is ignored even when it is
    ''' set.
    ''' </summary>
    Public ReadOnly Property UserAngleUnitResolved As AngleUnit
        Get
            ' Runs before any flag is read on every access, so whatever it establishes is in place
            ' for the checks below; the same call opens every property in this file.
            SetDefaultUnits()

            ' The application-wide choice takes precedence over the model's own setting.
            If ApplicationSettings.Current.HasUserAngleUnit Then
                Return CType(ApplicationSettings.Current.UserAngleUnit, AngleUnit)
            End If

            If Not HasUserAngleUnit Then
                ' A new Unspecified unit is built on every call instead of returning Nothing, so
                ' callers can read the result without a null check; HasResolvedUserAngleUnit tells
                ' this fallback apart from a real choice.
                Return New AngleUnit(AngleUnitName.Unspecified)
            End If

            ' Reached only when the application has no angle unit and the model does.
            Return CType(UserAngleUnit, AngleUnit)
        End Get
    End Property

    ''' <summary>
    ''' True exactly when UserAngleUnitResolved would return a set unit from the application or the
    ''' model, and False when it would fall back to Unspecified. Both run the same checks in the
    ''' same order, so they stay in step.
    ''' </summary>
    Public ReadOnly Property HasResolvedUserAngleUnit As Boolean
        Get
            SetDefaultUnits()

            If ApplicationSettings.Current.HasUserAngleUnit Then
                Return True
            End If

            If Not HasUserAngleUnit Then
                Return False
            End If

            Return True
        End Get
    End Property

    ''' <summary>
    ''' Follows the angle-unit precedence: application setting, then model setting, then a
    ''' TemperatureUnit named Unspecified.
    ''' </summary>
    Public ReadOnly Property UserTemperatureUnitResolved As TemperatureUnit
        Get
            SetDefaultUnits()

            If ApplicationSettings.Current.HasUserTemperatureUnit Then
                Return CType(ApplicationSettings.Current.UserTemperatureUnit, TemperatureUnit)
            End If

            If Not HasUserTemperatureUnit Then
                Return New TemperatureUnit(TemperatureUnitName.Unspecified)
            End If

            Return CType(UserTemperatureUnit, TemperatureUnit)
        End Get
    End Property

    ''' <summary>
    ''' False only when neither the application nor the model has a temperature unit, matching the
    ''' Unspecified fallback of UserTemperatureUnitResolved.
    ''' </summary>
    Public ReadOnly Property HasResolvedUserTemperatureUnit As Boolean
        Get
            SetDefaultUnits()

            If ApplicationSettings.Current.HasUserTemperatureUnit Then
                Return True
            End If

            If Not HasUserTemperatureUnit Then
                Return False
            End If

            Return True
        End Get
    End Property

    ''' <summary>
    ''' Example: with both the application and model time flags False, both checks fail and a
    ''' TimeUnit named Unspecified is returned.
    ''' </summary>
    Public ReadOnly Property UserTimeUnitResolved As TimeUnit
        Get
            SetDefaultUnits()

            If ApplicationSettings.Current.HasUserTimeUnit Then
                Return CType(ApplicationSettings.Current.UserTimeUnit, TimeUnit)
            End If

            If Not HasUserTimeUnit Then
                Return New TimeUnit(TimeUnitName.Unspecified)
            End If

            Return CType(UserTimeUnit, TimeUnit)
        End Get
    End Property

    ''' <summary>
    ''' Matches UserTimeUnitResolved: True when the application or the model has a time unit.
    ''' </summary>
    Public ReadOnly Property HasResolvedUserTimeUnit As Boolean
        Get
            SetDefaultUnits()

            If ApplicationSettings.Current.HasUserTimeUnit Then
                Return True
            End If

            If Not HasUserTimeUnit Then
                Return False
            End If

            Return True
        End Get
    End Property

    ''' <summary>
    ''' This Has property comes before its Resolved partner in the file, but that order has no
    ''' effect; the pair still shares the application-then-model precedence.
    ''' </summary>
    Public ReadOnly Property HasResolvedUserPowerUnit As Boolean
        Get
            SetDefaultUnits()

            If ApplicationSettings.Current.HasUserPowerUnit Then
                Return True
            End If

            If Not HasUserPowerUnit Then
                Return False
            End If

            Return True
        End Get
    End Property

    ''' <summary>
    ''' If both the application and the model have a power unit, the application's is returned and
    ''' the model's is never read.
    ''' </summary>
    Public ReadOnly Property UserPowerUnitResolved As PowerUnit
        Get
            SetDefaultUnits()

            If ApplicationSettings.Current.HasUserPowerUnit Then
                Return CType(ApplicationSettings.Current.UserPowerUnit, PowerUnit)
            End If

            If Not HasUserPowerUnit Then
                Return New PowerUnit(PowerUnitName.Unspecified)
            End If

            Return CType(UserPowerUnit, PowerUnit)
        End Get
    End Property

    ''' <summary>
    ''' False only when neither source has a pressure unit, which is when UserPressureUnitResolved
    ''' returns its Unspecified placeholder.
    ''' </summary>
    Public ReadOnly Property HasResolvedUserPressureUnit As Boolean
        Get
            SetDefaultUnits()

            If ApplicationSettings.Current.HasUserPressureUnit Then
                Return True
            End If

            If Not HasUserPressureUnit Then
                Return False
            End If

            Return True
        End Get
    End Property

    ''' <summary>
    ''' Pressure resolves with the same application-then-model precedence and an Unspecified
    ''' fallback.
    ''' </summary>
    Public ReadOnly Property UserPressureUnitResolved As PressureUnit
        Get
            SetDefaultUnits()

            If ApplicationSettings.Current.HasUserPressureUnit Then
                Return CType(ApplicationSettings.Current.UserPressureUnit, PressureUnit)
            End If

            If Not HasUserPressureUnit Then
                Return New PressureUnit(PressureUnitName.Unspecified)
            End If

            Return CType(UserPressureUnit, PressureUnit)
        End Get
    End Property

    ''' <summary>
    ''' Sound pressure has its own unit type and flags, separate from pressure, but resolves the
    ''' same way.
    ''' </summary>
    Public ReadOnly Property UserSoundPressureUnitResolved As SoundPressureUnit
        Get
            SetDefaultUnits()

            If ApplicationSettings.Current.HasUserSoundPressureUnit Then
                Return CType(ApplicationSettings.Current.UserSoundPressureUnit, SoundPressureUnit)
            End If

            If Not HasUserSoundPressureUnit Then
                Return New SoundPressureUnit(SoundPressureUnitName.Unspecified)
            End If

            Return CType(UserSoundPressureUnit, SoundPressureUnit)
        End Get
    End Property

    Public ReadOnly Property HasResolvedUserSoundPressureUnit As Boolean
        Get
            SetDefaultUnits()

            If ApplicationSettings.Current.HasUserSoundPressureUnit Then
                Return True
            End If

            If Not HasUserSoundPressureUnit Then
                Return False
            End If

            Return True
        End Get
    End Property

    ''' <summary>
    ''' Force resolves with the application-then-model order and ends on a ForceUnit named
    ''' Unspecified.
    ''' </summary>
    Public ReadOnly Property UserForceUnitResolved As ForceUnit
        Get
            SetDefaultUnits()

            If ApplicationSettings.Current.HasUserForceUnit Then
                Return CType(ApplicationSettings.Current.UserForceUnit, ForceUnit)
            End If

            If Not HasUserForceUnit Then
                Return New ForceUnit(ForceUnitName.Unspecified)
            End If

            Return CType(UserForceUnit, ForceUnit)
        End Get
    End Property

    Public ReadOnly Property HasResolvedUserForceUnit As Boolean
        Get
            SetDefaultUnits()

            If ApplicationSettings.Current.HasUserForceUnit Then
                Return True
            End If

            If Not HasUserForceUnit Then
                Return False
            End If

            Return True
        End Get
    End Property

    ''' <summary>
    ''' Electric current follows the same three-step order as the units above.
    ''' </summary>
    Public ReadOnly Property UserElectricCurrentUnitResolved As ElectricCurrentUnit
        Get
            SetDefaultUnits()

            If ApplicationSettings.Current.HasUserElectricCurrentUnit Then
                Return CType(ApplicationSettings.Current.UserElectricCurrentUnit, ElectricCurrentUnit)
            End If

            If Not HasUserElectricCurrentUnit Then
                Return New ElectricCurrentUnit(ElectricCurrentUnitName.Unspecified)
            End If

            Return CType(UserElectricCurrentUnit, ElectricCurrentUnit)
        End Get
    End Property

    Public ReadOnly Property HasResolvedUserElectricCurrentUnit As Boolean
        Get
            SetDefaultUnits()

            If ApplicationSettings.Current.HasUserElectricCurrentUnit Then
                Return True
            End If

            If Not HasUserElectricCurrentUnit Then
                Return False
            End If

            Return True
        End Get
    End Property

    ''' <summary>
    ''' The precedence matches the other quantities; only the fallback differs.
    ''' </summary>
    Public ReadOnly Property UserThermalTransmittanceUnitResolved As ThermalTransmittanceUnit
        Get
            SetDefaultUnits()

            If ApplicationSettings.Current.HasUserThermalTransmittanceUnit Then
                Return CType(ApplicationSettings.Current.UserThermalTransmittanceUnit, ThermalTransmittanceUnit)
            End If

            If Not HasUserThermalTransmittanceUnit Then
                ' Here the fallback is a parameterless ThermalTransmittanceUnit, not one built
                ' from an Unspecified name. Callers that need to spot the fallback should use
                ' HasResolvedUserThermalTransmittanceUnit, not inspect the returned value.
                Return New ThermalTransmittanceUnit()
            End If

            Return CType(UserThermalTransmittanceUnit, ThermalTransmittanceUnit)
        End Get
    End Property

    Public ReadOnly Property HasResolvedUserThermalTransmittanceUnit As Boolean
        Get
            SetDefaultUnits()

            If ApplicationSettings.Current.HasUserThermalTransmittanceUnit Then
                Return True
            End If

            If Not HasUserThermalTransmittanceUnit Then
                Return False
            End If

            Return True
        End Get
    End Property

    ''' <summary>
    ''' Linear velocity resolves with the application-then-model precedence.
    ''' </summary>
    Public ReadOnly Property UserLinearVelocityUnitResolved As LinearVelocityUnit
        Get
            SetDefaultUnits()

            If ApplicationSettings.Current.HasUserLinearVelocityUnit Then
                Return CType(ApplicationSettings.Current.UserLinearVelocityUnit, LinearVelocityUnit)
            End If

            If Not HasUserLinearVelocityUnit Then
                ' Like the thermal transmittance case, the fallback is a parameterless
                ' LinearVelocityUnit rather than a named Unspecified one.
                Return New LinearVelocityUnit()
            End If

            Return CType(UserLinearVelocityUnit, LinearVelocityUnit)
        End Get
    End Property

    ''' <summary>
    ''' True when either the application or the model has a linear velocity unit.
    ''' </summary>
    Public ReadOnly Property HasResolvedUserLinearVelocityUnit As Boolean
        Get
            SetDefaultUnits()

            If ApplicationSettings.Current.HasUserLinearVelocityUnit Then
                Return True
            End If

            If Not HasUserLinearVelocityUnit Then
                Return False
            End If

            Return True
        End Get
    End Property

    ''' <summary>
    ''' The volumetric flow rate unit uses the same application-then-model precedence.
    ''' </summary>
    Public ReadOnly Property UserVolumetricFlowrateUnitResolved As VolumetricFlowrateUnit
        Get
            SetDefaultUnits()

            If ApplicationSettings.Current.HasUserVolumetricFlowrateUnit Then
                Return CType(ApplicationSettings.Current.UserVolumetricFlowrateUnit, VolumetricFlowrateUnit)
            End If

            If Not HasUserVolumetricFlowrateUnit Then
                ' The fallback is a parameterless VolumetricFlowrateUnit, built afresh on each
                ' access when neither source has a flow rate unit.
                Return New VolumetricFlowrateUnit()
            End If

            Return CType(UserVolumetricFlowrateUnit, VolumetricFlowrateUnit)
        End Get
    End Property

End Class
End Namespace
