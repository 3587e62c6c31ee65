' Stand-in for the licence validator that part 023 loads (the outside assembly the branding record
' names, reached through Launcher.ILicenseValidator). It always refuses: it hands no challenge back,
' so the launcher's handshake fails, it is never Valid, its licence answer is empty, and it neither
' borrows nor releases a network licence. It holds no key and accepts none.
Imports Launcher

Public Class LicenseValidator
    Implements ILicenseValidator

    Private Const NoLicence As String = "No licence: the licence validator is a stand-in that always refuses."

    Public Function Authenticate(ByVal challenge As String) As String Implements ILicenseValidator.Authenticate
        Return String.Empty
    End Function

    Public Sub Initialize(ByVal values As String()) Implements ILicenseValidator.Initialize
    End Sub

    Public ReadOnly Property Valid As Boolean Implements ILicenseValidator.Valid
        Get
            Return False
        End Get
    End Property

    Public Function Validate() As String Implements ILicenseValidator.Validate
        Return String.Empty
    End Function

    Public Function Activate() As String Implements ILicenseValidator.Activate
        Return String.Empty
    End Function

    Public Function Release(ByRef message As String) As Boolean Implements ILicenseValidator.Release
        message = NoLicence
        Return False
    End Function

    Public Function ReleaseNetwork(ByRef message As String) As Boolean Implements ILicenseValidator.ReleaseNetwork
        message = NoLicence
        Return False
    End Function

    Public Function BorrowNetwork(ByRef message As String) As Boolean Implements ILicenseValidator.BorrowNetwork
        message = NoLicence
        Return False
    End Function

    Public ReadOnly Property BorrowType As BorrowType Implements ILicenseValidator.BorrowType
        Get
            Return BorrowType.None
        End Get
    End Property

    Public ReadOnly Property IsNetworkBorrowed As Boolean Implements ILicenseValidator.IsNetworkBorrowed
    Public ReadOnly Property AllowRelease As Boolean Implements ILicenseValidator.AllowRelease
    Public ReadOnly Property AllowActivate As Boolean Implements ILicenseValidator.AllowActivate
    Public ReadOnly Property ReleaseCaption As String = String.Empty Implements ILicenseValidator.ReleaseCaption
    Public ReadOnly Property ReleaseMessage As String = NoLicence Implements ILicenseValidator.ReleaseMessage
    Public ReadOnly Property UserName As String = String.Empty Implements ILicenseValidator.UserName
    Public ReadOnly Property UserCompany As String = String.Empty Implements ILicenseValidator.UserCompany
    Public ReadOnly Property UserEmail As String = String.Empty Implements ILicenseValidator.UserEmail
    Public ReadOnly Property UserPhone As String = String.Empty Implements ILicenseValidator.UserPhone
    Public ReadOnly Property ActivationKey As String = String.Empty Implements ILicenseValidator.ActivationKey
    Public ReadOnly Property AdditionalLicenseInfo As String = NoLicence Implements ILicenseValidator.AdditionalLicenseInfo

End Class
