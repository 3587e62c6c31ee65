' Exposes the user's chosen unit for each kind of measured quantity as a read/write property over
' the shared Application.UnitUtility. The class holds no fields, so every instance reads and
' writes the same state. Each getter checks the matching HasUser flag first and gives Nothing when
' no unit has been recorded. Each setter passes its value straight to the matching User member.
' Instances can only be created within this assembly, through the Friend constructor.
#Region "Imports"

Imports Belritro.simplebim.Developer.Core.Units
Imports Application = Belritro.simplebim.Developer.Core.Application

#End Region 'Imports

Namespace Belritro.simplebim.Developer.Desktop.Frame

#Region "Classes"

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Provides access to the units chosen by the user.
  ''' </summary>
  ''' -----------------------------------------------------------------------------
  Public Class UnitConfiguration

#Region "Constructors"

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Constructor for internally instancing this class.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Friend Sub New()
    End Sub

#End Region 'Constructors

#Region "Properties"

    Public Property CountUnit As CountUnit
      Get
        ' When HasUserCountUnit is False, UserCountUnit is never read and Nothing is returned, so
        ' callers must treat Nothing as no user choice. If CountUnit is a value type, Nothing
        ' becomes that type's default value.
        Return If(Not Application.UnitUtility.HasUserCountUnit, Nothing, Application.UnitUtility.UserCountUnit)
      End Get
      Set
        ' Writes straight through to UnitUtility with no checks of its own, so the new value is
        ' seen at once by any other code that reads UserCountUnit.
        Application.UnitUtility.UserCountUnit = Value
      End Set
    End Property

    Public Property LenghtUnit As LengthUnit
      Get
        ' The same guarded read as CountUnit: HasUserLengthUnit decides between Nothing and
        ' UserLengthUnit.
        Return If(Not Application.UnitUtility.HasUserLengthUnit, Nothing, Application.UnitUtility.UserLengthUnit)
      End Get
      Set
        ' The property is spelled LenghtUnit, unlike its type and backing member, so callers must
        ' use that spelling.
        Application.UnitUtility.UserLengthUnit = Value
      End Set
    End Property

    Public Property AreaUnit As AreaUnit
      Get
        Return If(Not Application.UnitUtility.HasUserAreaUnit, Nothing, Application.UnitUtility.UserAreaUnit)
      End Get
      Set
        Application.UnitUtility.UserAreaUnit = Value
      End Set
    End Property

    Public Property VolumeUnit As VolumeUnit
      Get
        ' As with the other getters, a False flag short-circuits to Nothing, so UserVolumeUnit is
        ' read only once a volume unit has been chosen.
        Return If(Not Application.UnitUtility.HasUserVolumeUnit, Nothing, Application.UnitUtility.UserVolumeUnit)
      End Get
      Set
        Application.UnitUtility.UserVolumeUnit = Value
      End Set
    End Property

    Public Property MassUnit As MassUnit
      Get
        Return If(Not Application.UnitUtility.HasUserMassUnit, Nothing, Application.UnitUtility.UserMassUnit)
      End Get
      Set
        Application.UnitUtility.UserMassUnit = Value
      End Set
    End Property

    Public Property AngleUnit As AngleUnit
      Get
        Return If(Not Application.UnitUtility.HasUserAngleUnit, Nothing, Application.UnitUtility.UserAngleUnit)
      End Get
      Set
        Application.UnitUtility.UserAngleUnit = Value
      End Set
    End Property

    Public Property TemperatureUnit As TemperatureUnit
      Get
        ' Temperature follows the same pattern: HasUserTemperatureUnit guards UserTemperatureUnit,
        ' and Nothing stands for no choice.
        Return If(Not Application.UnitUtility.HasUserTemperatureUnit, Nothing, Application.UnitUtility.UserTemperatureUnit)
      End Get
      Set
        Application.UnitUtility.UserTemperatureUnit = Value
      End Set
    End Property

    Public Property TimeUnit As TimeUnit
      Get
        Return If(Not Application.UnitUtility.HasUserTimeUnit, Nothing, Application.UnitUtility.UserTimeUnit)
      End Get
      Set
        Application.UnitUtility.UserTimeUnit = Value
      End Set
    End Property

    Public Property PowerUnit As PowerUnit
      Get
        Return If(Not Application.UnitUtility.HasUserPowerUnit, Nothing, Application.UnitUtility.UserPowerUnit)
      End Get
      Set
        Application.UnitUtility.UserPowerUnit = Value
      End Set
    End Property

    Public Property PressureUnit As PressureUnit
      Get
        ' Returns Nothing unless HasUserPressureUnit is True, so an unset pressure unit never
        ' reaches callers as a stored value.
        Return If(Not Application.UnitUtility.HasUserPressureUnit, Nothing, Application.UnitUtility.UserPressureUnit)
      End Get
      Set
        Application.UnitUtility.UserPressureUnit = Value
      End Set
    End Property

    Public Property SoundPressureUnit As SoundPressureUnit
      Get
        Return If(Not Application.UnitUtility.HasUserSoundPressureUnit, Nothing, Application.UnitUtility.UserSoundPressureUnit)
      End Get
      Set
        Application.UnitUtility.UserSoundPressureUnit = Value
      End Set
    End Property

    Public Property ThermalTransmittanceUnit As ThermalTransmittanceUnit
      Get
        ' The flag and value members used here both carry the full ThermalTransmittance name,
        ' matching the property.
        Return If(Not Application.UnitUtility.HasUserThermalTransmittanceUnit, Nothing, Application.UnitUtility.UserThermalTransmittanceUnit)
      End Get
      Set
        Application.UnitUtility.UserThermalTransmittanceUnit = Value
      End Set
    End Property

    Public Property LinearVelocityUnit As LinearVelocityUnit
      Get
        Return If(Not Application.UnitUtility.HasUserLinearVelocityUnit, Nothing, Application.UnitUtility.UserLinearVelocityUnit)
      End Get
      Set
        Application.UnitUtility.UserLinearVelocityUnit = Value
      End Set
    End Property

    Public Property VolumetricFlowrateUnit As VolumetricFlowrateUnit
      Get
        ' This property is spelled VolumetricFlowrateUnit, but it maps to
        ' HasUserVolumetricFlowRateUnit and UserVolumetricFlowRateUnit in UnitUtility.
        Return If(Not Application.UnitUtility.HasUserVolumetricFlowRateUnit, Nothing, Application.UnitUtility.UserVolumetricFlowRateUnit)
      End Get
      Set
        ' As with every setter here, the assignment goes directly to UnitUtility, and this class
        ' keeps no copy of the value.
        Application.UnitUtility.UserVolumetricFlowRateUnit = Value
      End Set
    End Property

#End Region 'Properties
  End Class 'UnitConfiguration

#End Region 'Classes

End Namespace 'Belritro.simplebim.Developer.Desktop.Frame
