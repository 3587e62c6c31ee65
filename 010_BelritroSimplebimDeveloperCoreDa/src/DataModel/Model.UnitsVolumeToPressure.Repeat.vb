' Exposes the model's default units for volume, mass, angle, temperature, time, power and
' pressure, each through the same lazy getter and recording setter. A getter first calls
' TryGetOverrideUnit on its backing field. If the field is still empty afterwards, it caches a new
' unit object and returns Nothing. A cached unit whose name is _undefined is also returned as
' Nothing. A setter records the change through AddOverrideUnitName when the field already holds an
' object, otherwise through SetOverrideUnit, and then replaces the field. Because a read can leave
' a placeholder in the field, reading a unit before setting it decides which recording call the
' setter makes.
Imports Belritro.simplebim.Developer.Core.Units
Imports Belritro.simplebim.Developer.Core.DataCube.MathLib
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.simplebim.Developer.Core.DataCube.Facet
Imports Belritro.simplebim.Developer.Core.Topology

Namespace DataModel
Partial Public NotInheritable Class Model : Implements IDisposable, IWithAppearance3D, IComparable(Of Model)

#Region "Members"

#Region "Code Units"

    ''' <summary>
    ''' Backing field shared by the volume getter and setter. Nothing means no read or write has
    ''' filled it yet.
    ''' </summary>
    Private myVolumeUnit   As VolumeUnit
    ''' <summary>
    ''' Default unit value for getting quantities  in Volume Dimension
    ''' </summary>
    Public Property VolumeUnit As VolumeUnit
        Get

            ' The lookup runs only while the field is empty, so once the field holds an object,
            ' later reads reuse it without asking for an override again.
            If Me.myVolumeUnit Is Nothing Then
                Me.TryGetOverrideUnit(Me.myVolumeUnit)
            End If

            ' When the lookup found nothing, a new VolumeUnit is cached so the next read skips the
            ' lookup, but this read still hands Nothing to the caller.
            If Me.myVolumeUnit Is Nothing Then
                Me.myVolumeUnit = New VolumeUnit()
                Return Nothing
            End If

            ' A cached unit named _undefined is treated as unset, so callers get Nothing rather
            ' than that object.
            If Me.myVolumeUnit.VolumeUnitName = VolumeUnitName._undefined Then Return Nothing

            Return myVolumeUnit

        End Get
        Set(value As VolumeUnit)

            ' The branch tests the raw field, not the property. After any earlier read that found
            ' no override, the field holds a placeholder, so the change goes through
            ' AddOverrideUnitName with the old object instead of SetOverrideUnit.
            If myVolumeUnit IsNot Nothing Then
                Me.AddOverrideUnitName(myVolumeUnit, value)
            Else
                ' Reached only while the field is still empty. The override key comes from
                ' Constants.nameOf applied to that empty field.
                Me.SetOverrideUnit(Constants.nameOf(myVolumeUnit), value)
            End If

            ' The field is replaced only after recording, so both recording calls still see the
            ' previous unit. Assigning Nothing makes the next read repeat the override lookup.
            myVolumeUnit = value

        End Set
    End Property

    ''' <summary>
    ''' Reads through the getter, so checking it can trigger the override lookup and cache a
    ''' placeholder. It is False both when no unit was found and when the unit is named _undefined.
    ''' </summary>
    Public ReadOnly Property HasVolumeUnit As Boolean
        Get
            Return Me.VolumeUnit IsNot Nothing
        End Get
    End Property


    Private myMassUnit   As MassUnit
    ''' <summary>
    ''' Mass follows the volume pattern: a lazy lookup, a placeholder when nothing is found, and
    ''' MassUnitName._undefined meaning unset.
    ''' </summary>
    Public Property MassUnit As MassUnit
        Get

            If Me.myMassUnit Is Nothing Then
                Me.TryGetOverrideUnit(Me.myMassUnit)
            End If

            If Me.myMassUnit Is Nothing Then
                Me.myMassUnit = New MassUnit()
                Return Nothing
            End If

            If Me.myMassUnit.MassUnitName = MassUnitName._undefined Then Return Nothing

            Return myMassUnit
        End Get
        Set(value As MassUnit)
            ' The same ordering rule as for volume applies: a prior read of MassUnit makes this
            ' take the AddOverrideUnitName branch.
            If myMassUnit IsNot Nothing Then
                Me.AddOverrideUnitName(myMassUnit, value)
            Else
                Me.SetOverrideUnit(Constants.nameOf(myMassUnit), value)
            End If
            myMassUnit = value

        End Set
    End Property

    Public ReadOnly Property HasMassUnit As Boolean
        Get
            Return Me.MassUnit IsNot Nothing
        End Get
    End Property

    Private myAngleUnit As AngleUnit
    Public Property AngleUnit As AngleUnit
        Get
            If Me.myAngleUnit Is Nothing Then
                Me.TryGetOverrideUnit(Me.myAngleUnit)
            End If

            If Me.myAngleUnit Is Nothing Then
                Me.myAngleUnit = New AngleUnit()
                Return Nothing
            End If

            If Me.myAngleUnit.AngleUnitName = AngleUnitName._undefined Then Return Nothing

            Return myAngleUnit
        End Get
        Set(value As AngleUnit)
            If myAngleUnit IsNot Nothing Then
                Me.AddOverrideUnitName(myAngleUnit, value)
            Else
                Me.SetOverrideUnit(Constants.nameOf(myAngleUnit), value)
            End If
            myAngleUnit = value

        End Set
    End Property

    Public ReadOnly Property HasAngleUnit As Boolean
        Get
            Return Me.AngleUnit IsNot Nothing
        End Get
    End Property


    Private myTemperatureUnit As TemperatureUnit
    ''' <summary>
    ''' Temperature uses the same read and write sequence, so a placeholder from an earlier read
    ''' also steers this setter away from SetOverrideUnit.
    ''' </summary>
    Public Property TemperatureUnit As TemperatureUnit
        Get

            If Me.myTemperatureUnit Is Nothing Then
                Me.TryGetOverrideUnit(Me.myTemperatureUnit)
            End If

            If Me.myTemperatureUnit Is Nothing Then
                Me.myTemperatureUnit = New TemperatureUnit()
                Return Nothing
            End If

            If Me.myTemperatureUnit.TemperatureUnitName = TemperatureUnitName._undefined Then Return Nothing

            Return myTemperatureUnit
        End Get
        Set(value As TemperatureUnit)

            If myTemperatureUnit IsNot Nothing Then
                Me.AddOverrideUnitName(myTemperatureUnit, value)
            Else
                Me.SetOverrideUnit(Constants.nameOf(myTemperatureUnit), value)
            End If

            myTemperatureUnit = value

        End Set
    End Property

    Public ReadOnly Property HasTemperatureUnit As Boolean
        Get
            Return Me.TemperatureUnit IsNot Nothing
        End Get
    End Property

    Private myTimeUnit   As TimeUnit
    Public Property TimeUnit As TimeUnit
        Get
            If Me.myTimeUnit Is Nothing Then
                Me.TryGetOverrideUnit(Me.myTimeUnit)
            End If

            If Me.myTimeUnit Is Nothing Then
                Me.myTimeUnit = New TimeUnit()
                Return Nothing
            End If

            If Me.myTimeUnit.TimeUnitName = TimeUnitName._undefined Then Return Nothing

            Return myTimeUnit
        End Get
        Set(value As TimeUnit)

            If myTimeUnit IsNot Nothing Then
                Me.AddOverrideUnitName(myTimeUnit, value)
            Else
                Me.SetOverrideUnit(Constants.nameOf(myTimeUnit), value)
            End If

            myTimeUnit = value

        End Set
    End Property

    ''' <summary>
    ''' Like the other Has checks, this can populate myTimeUnit as a side effect of the read.
    ''' </summary>
    Public ReadOnly Property HasTimeUnit As Boolean
        Get
            Return Me.TimeUnit IsNot Nothing
        End Get
    End Property


    Private myPowerUnit As PowerUnit
    Public Property PowerUnit As PowerUnit
        Get
            If Me.myPowerUnit Is Nothing Then
                Me.TryGetOverrideUnit(Me.myPowerUnit)
            End If

            If Me.myPowerUnit Is Nothing Then
                Me.myPowerUnit = New PowerUnit()
                Return Nothing
            End If

            If Me.myPowerUnit.PowerUnitName = PowerUnitName._undefined Then Return Nothing

            Return myPowerUnit
        End Get
        Set(value As PowerUnit)

            If myPowerUnit IsNot Nothing Then
                Me.AddOverrideUnitName(myPowerUnit, value)
            Else
                Me.SetOverrideUnit(Constants.nameOf(myPowerUnit), value)
            End If

            myPowerUnit = value

        End Set
    End Property

    Public ReadOnly Property HasPowerUnit As Boolean
        Get
            Return Me.PowerUnit IsNot Nothing
        End Get
    End Property

    Private myPressureUnit As PressureUnit
    ''' <summary>
    ''' Pressure repeats the pattern, with PressureUnitName._undefined meaning unset.
    ''' </summary>
    Public Property PressureUnit As PressureUnit
        Get
            If Me.myPressureUnit Is Nothing Then
                Me.TryGetOverrideUnit(Me.myPressureUnit)
            End If

            If Me.myPressureUnit Is Nothing Then
                Me.myPressureUnit = New PressureUnit()
                Return Nothing
            End If

            If Me.myPressureUnit.PressureUnitName = PressureUnitName._undefined Then Return Nothing

            Return myPressureUnit

        End Get
        Set(value As PressureUnit)

            ' Setting PressureUnit before any read reaches SetOverrideUnit. Setting it after a
            ' read records through AddOverrideUnitName with the previous object.
            If myPressureUnit IsNot Nothing Then
                Me.AddOverrideUnitName(myPressureUnit, value)
            Else
                Me.SetOverrideUnit(Constants.nameOf(myPressureUnit), value)
            End If

            myPressureUnit = value

        End Set
    End Property
    ''' <summary>
    ''' Going through the getter means this check can trigger the pressure override lookup and cache
    ''' a placeholder on first use.
    ''' </summary>
    Public ReadOnly Property HasPressureUnit As Boolean
        Get
            Return Me.PressureUnit IsNot Nothing
        End Get
    End Property
#End Region


#End Region

End Class
End Namespace
