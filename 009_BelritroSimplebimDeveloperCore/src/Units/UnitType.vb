Namespace Units
''' <summary>
''' The names of the units supported by Simplebim
''' </summary>
''' <remarks></remarks>
Public Enum UnitType
    ''' <summary>
    ''' Values are implicit after Unknown = 0, e.g. Length is 3, so inserting a member shifts every
    ''' later value.
    ''' </summary>
    Unknown = 0
    Other
    Count
    Length
    Area
    Volume
    Mass
    Angle
    Temperature
    Time
    Power
    ThermalTransmittance
    VolumetricFlowrate
    Pressure
    LinearVelocity
    SoundPressure
    ElectricCurrent
    Force
    Monetary
    Frequency
    ElectricVoltage
    ' The unit types part 011's DC units name.
    AngleRadAndDegrees
    AngleRad
    AngleDegrees
    Slope
    MassDensity
    ThermalExpansion
    ElectricPotential
    ThermodynamicTemperature
    LuminousIntensity
    LinearDensity
    Crs
    ' The IFC measure unit types part 025's property reader names.
    MomentOfInertia
    IsothermalMoistureCapacity
    LinearForce
    PerLength
    RotationalFrequency
    SectionModulus
    SoundPower
    SpecificHeatCapacity
    ' Other types parts 010, 015 and others use.
    Energy
    ' The unit types part 013's IFC4 wrappers name.
    SIPrefix
    Dimensionless
    Identifier
    ' Other names of Unknown (a column with no unit), last so that the members above keep their own values.
    None = Unknown
    Undefined = Unknown
End Enum
End Namespace
