Namespace Launcher

    ''' <summary>
    ''' The licence validator that the launcher loads from the assembly the branding record names
    ''' (DesktopApplication.LoadValidatorFromAssembly), written from its callers: the handshake
    ''' (Authenticate, Initialize, Valid), the licence answer (Validate, Activate), the licence holder
    ''' shown in the frame, and the network licence (borrow, release).
    ''' </summary>
    Public Interface ILicenseValidator
        Function Authenticate(ByVal challenge As String) As String
        Sub Initialize(ByVal values As String())
        ReadOnly Property Valid As Boolean
        Function Validate() As String
        Function Activate() As String
        Function Release(ByRef message As String) As Boolean
        Function ReleaseNetwork(ByRef message As String) As Boolean
        Function BorrowNetwork(ByRef message As String) As Boolean
        ReadOnly Property BorrowType As BorrowType
        ReadOnly Property IsNetworkBorrowed As Boolean
        ReadOnly Property AllowRelease As Boolean
        ReadOnly Property ReleaseCaption As String
        ReadOnly Property ReleaseMessage As String
        ReadOnly Property AllowActivate As Boolean
        ReadOnly Property UserName As String
        ReadOnly Property UserCompany As String
        ReadOnly Property UserEmail As String
        ReadOnly Property UserPhone As String
        ReadOnly Property ActivationKey As String
        ReadOnly Property AdditionalLicenseInfo As String
    End Interface

    ''' <summary>
    ''' How a network licence may be borrowed. BorrowNetworkLicense names the values by where the
    ''' licence goes (Application, Network), ApplyLicenseConfiguration by the control the frame shows
    ''' for them (Checkbox, Button).
    ''' </summary>
    Public Enum BorrowType
        None
        Application
        Network
        Checkbox = Application
        Button = Network
    End Enum

End Namespace
