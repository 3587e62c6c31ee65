Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.Libraries.DC
Imports Xunit

Public Class ConfigurationTests

    ''' <summary>A module's settings as configBase subclasses hold them: shipped values, then ResolveDefaults.</summary>
    Private Class ToolSettings
        Inherits configBase

        ''' <summary>
        ''' Two shipped values are set up. GHOST is on and visible and reads as on, while FLY is off
        ''' with no visibility part and reads as off. Any other key has no shipped value.
        ''' </summary>
        Public Sub New()
            Configuration.Add("GHOST", Configurations.CONFVALUE_ON_VISIBLE)
            Configuration.Add("FLY", Configurations.CONFVALUE_OFF)
            ResolveDefaults()
        End Sub

        ''' <summary>
        ''' Setting and Shown both read and write the one stored value per key, which holds the
        ''' switch and the visibility together. Changing one part rewrites the value and keeps the
        ''' other part.
        ''' </summary>
        Public Property Setting(key As String) As Boolean
            Get
                Return IsOn(key)
            End Get
            Set(value As Boolean)
                SetOnOff(key, value)
            End Set
        End Property

        Public Property Shown(key As String) As Boolean
            Get
                Return IsVisible(key)
            End Get
            Set(value As Boolean)
                SetVisibleHidden(key, value)
            End Set
        End Property
    End Class

    <Fact>
    Public Sub ConfigurationIsOnOnlyWhenTheKeyIsThere()
        Dim config As New ModuleConfiguration()
        ' Only GHOST is added, so FLY is an absent key: it reads as not on and as off.
        config.Add(Configurations.CONFKEY_GHOST, Configurations.CONFVALUE_ON)

        Assert.True(Configurations.IsConfigurationOn(config, Configurations.CONFKEY_GHOST))
        Assert.False(Configurations.IsConfigurationOff(config, Configurations.CONFKEY_GHOST))
        Assert.False(Configurations.IsConfigurationOn(config, Configurations.CONFKEY_FLY))
        Assert.True(Configurations.IsConfigurationOff(config, Configurations.CONFKEY_FLY))
    End Sub

    <Fact>
    Public Sub SwitchAndVisibilityAreWrittenIntoTheModuleConfiguration()
        Dim settings As New ToolSettings()
        Assert.True(settings.Setting("GHOST"))
        Assert.False(settings.Setting("FLY"))

        ' Trace for GHOST: ON_VISIBLE becomes OFF_VISIBLE when switched off, and then OFF_HIDDEN
        ' when hidden. Each step leaves the other part unchanged.
        settings.Setting("GHOST") = False
        Assert.Equal(Configurations.CONFVALUE_OFF_VISIBLE, settings.Configuration.Item("GHOST").Value)
        Assert.False(settings.Setting("GHOST"))
        Assert.True(settings.Shown("GHOST"))

        settings.Shown("GHOST") = False
        Assert.Equal(Configurations.CONFVALUE_OFF_HIDDEN, settings.Configuration.Item("GHOST").Value)
        Assert.False(settings.Shown("GHOST"))

        ' FLY was shipped as plain OFF with no visibility part, so switching it on gives plain ON
        ' rather than ON_VISIBLE.
        settings.Setting("FLY") = True
        Assert.Equal(Configurations.CONFVALUE_ON, settings.Configuration.Item("FLY").Value)
        Assert.True(settings.Setting("FLY"))
    End Sub

    <Fact>
    Public Sub KeyWithoutShippedValueIsOffAndVisibleUntilSet()
        ' PAINT was never added. It reads as off and shown until one of the setters writes an
        ' entry for it.
        Dim settings As New ToolSettings()
        Assert.False(settings.Setting("PAINT"))
        Assert.True(settings.Shown("PAINT"))

        ' Hiding PAINT writes HIDDEN with no switch part. Switching it on afterwards combines the
        ' two parts into ON_HIDDEN.
        settings.Shown("PAINT") = False
        Assert.Equal(Configurations.CONFVALUE_HIDDEN, settings.Configuration.Item("PAINT").Value)
        Assert.False(settings.Setting("PAINT"))
        settings.Setting("PAINT") = True
        Assert.Equal(Configurations.CONFVALUE_ON_HIDDEN, settings.Configuration.Item("PAINT").Value)
    End Sub

End Class
