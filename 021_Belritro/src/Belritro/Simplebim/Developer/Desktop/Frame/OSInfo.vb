Namespace Belritro.Simplebim.Developer.Desktop.Frame
''' <summary>
''' The operating system's name, version, service pack and bitness, as FrameFactory.OsVersion
''' reports them (written from that caller; the first commit does not hold the class).
''' </summary>
Friend NotInheritable Class OSInfo

    Friend Enum Architecture
        Bit32 = 32
        Bit64 = 64
    End Enum

    Friend Shared ReadOnly Property Name As String
        Get
            Return My.Computer.Info.OSFullName.Trim()
        End Get
    End Property

    Friend Shared Function GetVersion() As String
        Return Environment.OSVersion.Version.ToString()
    End Function

    Friend Shared Function GetServicePack() As String
        Return Environment.OSVersion.ServicePack
    End Function

    Friend Shared Function GetArchitecture() As Architecture
        Return If(Environment.Is64BitOperatingSystem, Architecture.Bit64, Architecture.Bit32)
    End Function

End Class
End Namespace
