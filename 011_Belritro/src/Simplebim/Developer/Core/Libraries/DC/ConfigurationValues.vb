' Part 011: the on/off and visibility values configBase.vb stores and compares (CONFIG_*), missing
' from the first commit (its Imports names a namespace, Belritro.Simplebim.Developer.Application, that
' exists nowhere). They are the combined values Configurations already holds: on/off, on/off with a
' visibility part (VH/WARN = visible, ERR = hidden), and visibility alone (WARN = hidden, OFF_VH =
' visible), as configBase's comments describe them.
Namespace Belritro.Simplebim.Developer.Core.Libraries.DC

    Friend Module ConfigurationValues
        Friend Const CONFIG_ON As String = Configurations.CONFVALUE_ON
        Friend Const CONFIG_OFF As String = Configurations.CONFVALUE_OFF
        Friend Const CONFIG_ON_VH As String = Configurations.CONFVALUE_ON_VISIBLE
        Friend Const CONFIG_ON_ERR As String = Configurations.CONFVALUE_ON_HIDDEN
        Friend Const CONFIG_OFF_WARN As String = Configurations.CONFVALUE_OFF_VISIBLE
        Friend Const CONFIG_OFF_ERR As String = Configurations.CONFVALUE_OFF_HIDDEN
        Friend Const CONFIG_WARN As String = Configurations.CONFVALUE_HIDDEN
        Friend Const CONFIG_OFF_VH As String = Configurations.CONFVALUE_VISIBLE
    End Module

End Namespace
