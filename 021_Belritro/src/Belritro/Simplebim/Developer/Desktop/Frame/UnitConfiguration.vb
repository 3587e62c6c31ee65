' Exposes the application's user-chosen measurement units, one property per kind of quantity, as a
' thin pass-through to the shared Core.Application.UnitUtility object. The class has no fields of
' its own, so every instance reads and writes the same settings. A change made through one
' instance is seen by all others and by any code that uses UnitUtility directly. Each getter first
' asks UnitUtility whether a user unit of that kind exists and returns Nothing when it does not.
' Each setter forwards the value without checking it.
Imports Belritro.Simplebim.Developer.Core.Units

Namespace Belritro.Simplebim.Developer.Desktop.Frame

    ''' <summary>
    ''' Instances hold no copies of the settings, so creating several of them gives several views
    ''' onto the one UnitUtility state.
    ''' </summary>
    Public Class UnitConfiguration

        ''' <summary>
        ''' Friend limits construction to this assembly, so code outside it must get an instance
        ''' from code inside it.
        ''' </summary>
        Friend Sub New()
        End Sub

#Region "Properties"

        Public Property CountUnit As CountUnit
            Get
                ' The Has check comes before reading UserCountUnit, so an unset unit reads back as
                ' Nothing. If CountUnit is a reference type, Nothing is a null reference; if it is
                ' a value type, Nothing is that type's default value.
                Return If(Core.Application.UnitUtility.HasUserCountUnit, Core.Application.UnitUtility.UserCountUnit, Nothing)
            End Get
            Set(value As CountUnit)
                ' The value goes straight to UnitUtility with no validation. Whether assigning
                ' Nothing clears the user unit and makes HasUserCountUnit false is decided by
                ' UnitUtility, not by this class.
                Core.Application.UnitUtility.UserCountUnit = value
            End Set
        End Property

        Public Property LenghtUnit As LengthUnit
            Get
                ' Same guard as CountUnit. The property name differs from the UnitUtility member
                ' it wraps, UserLengthUnit, so searches for one will not find the other.
                Return If(Core.Application.UnitUtility.HasUserLengthUnit, Core.Application.UnitUtility.UserLengthUnit, Nothing)
            End Get
            Set(value As LengthUnit)
                Core.Application.UnitUtility.UserLengthUnit = value
            End Set
        End Property

        Public Property AreaUnit As AreaUnit
            Get
                Return If(Core.Application.UnitUtility.HasUserAreaUnit, Core.Application.UnitUtility.UserAreaUnit, Nothing)
            End Get
            Set(value As AreaUnit)
                Core.Application.UnitUtility.UserAreaUnit = value
            End Set
        End Property

        Public Property VolumeUnit As VolumeUnit
            Get
                Return If(Core.Application.UnitUtility.HasUserVolumeUnit, Core.Application.UnitUtility.UserVolumeUnit, Nothing)
            End Get
            Set(value As VolumeUnit)
                Core.Application.UnitUtility.UserVolumeUnit = value
            End Set
        End Property

        Public Property MassUnit As MassUnit
            Get
                Return If(Core.Application.UnitUtility.HasUserMassUnit, Core.Application.UnitUtility.UserMassUnit, Nothing)
            End Get
            Set(value As MassUnit)
                Core.Application.UnitUtility.UserMassUnit = value
            End Set
        End Property

        Public Property AngleUnit As AngleUnit
            Get
                ' Like every getter here, this calls UnitUtility twice: once for the flag, once
                ' for the unit.
                Return If(Core.Application.UnitUtility.HasUserAngleUnit, Core.Application.UnitUtility.UserAngleUnit, Nothing)
            End Get
            Set(value As AngleUnit)
                Core.Application.UnitUtility.UserAngleUnit = value
            End Set
        End Property

        Public Property TemperatureUnit As TemperatureUnit
            Get
                Return If(Core.Application.UnitUtility.HasUserTemperatureUnit, Core.Application.UnitUtility.UserTemperatureUnit, Nothing)
            End Get
            Set(value As TemperatureUnit)
                Core.Application.UnitUtility.UserTemperatureUnit = value
            End Set
        End Property

        Public Property TimeUnit As TimeUnit
            Get
                Return If(Core.Application.UnitUtility.HasUserTimeUnit, Core.Application.UnitUtility.UserTimeUnit, Nothing)
            End Get
            Set(value As TimeUnit)
                Core.Application.UnitUtility.UserTimeUnit = value
            End Set
        End Property

        Public Property PowerUnit As PowerUnit
            Get
                Return If(Core.Application.UnitUtility.HasUserPowerUnit, Core.Application.UnitUtility.UserPowerUnit, Nothing)
            End Get
            Set(value As PowerUnit)
                Core.Application.UnitUtility.UserPowerUnit = value
            End Set
        End Property

        Public Property PressureUnit As PressureUnit
            Get
                Return If(Core.Application.UnitUtility.HasUserPressureUnit, Core.Application.UnitUtility.UserPressureUnit, Nothing)
            End Get
            Set(value As PressureUnit)
                Core.Application.UnitUtility.UserPressureUnit = value
            End Set
        End Property

        Public Property MonetaryUnit As MonetaryUnit
            Get
                Return If(Core.Application.UnitUtility.HasUserMonetaryUnit, Core.Application.UnitUtility.UserMonetaryUnit, Nothing)
            End Get
            Set(value As MonetaryUnit)
                Core.Application.UnitUtility.UserMonetaryUnit = value
            End Set
        End Property

        Public Property SoundPressureUnit As SoundPressureUnit
            Get
                Return If(Core.Application.UnitUtility.HasUserSoundPressureUnit, Core.Application.UnitUtility.UserSoundPressureUnit, Nothing)
            End Get
            Set(value As SoundPressureUnit)
                Core.Application.UnitUtility.UserSoundPressureUnit = value
            End Set
        End Property

        Public Property ThermalTransmittanceUnit As ThermalTransmittanceUnit
            Get
                Return If(Core.Application.UnitUtility.HasUserThermalTransmittanceUnit, Core.Application.UnitUtility.UserThermalTransmittanceUnit, Nothing)
            End Get
            Set(value As ThermalTransmittanceUnit)
                Core.Application.UnitUtility.UserThermalTransmittanceUnit = value
            End Set
        End Property

        Public Property LinearVelocityUnit As LinearVelocityUnit
            Get
                Return If(Core.Application.UnitUtility.HasUserLinearVelocityUnit, Core.Application.UnitUtility.UserLinearVelocityUnit, Nothing)
            End Get
            Set(value As LinearVelocityUnit)
                Core.Application.UnitUtility.UserLinearVelocityUnit = value
            End Set
        End Property

        Public Property VolumetricFlowrateUnit As VolumetricFlowrateUnit
            Get
                ' This getter is guarded by HasUserVolumetricFlowRateUnit, and the setter below
                ' writes UserVolumetricFlowRateUnit on UnitUtility.
                Return If(Core.Application.UnitUtility.HasUserVolumetricFlowRateUnit, Core.Application.UnitUtility.UserVolumetricFlowRateUnit, Nothing)
            End Get
            Set(value As VolumetricFlowrateUnit)
                ' Setters never consult the Has flag. Reading the property right after assigning
                ' it returns the new value only if UnitUtility then reports the unit as set.
                Core.Application.UnitUtility.UserVolumetricFlowRateUnit = value
            End Set
        End Property

#End Region

    End Class
End Namespace
