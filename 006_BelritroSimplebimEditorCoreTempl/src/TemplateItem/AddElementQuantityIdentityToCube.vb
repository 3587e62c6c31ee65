Namespace TemplateItem
    ''' <summary>
    ''' Adds a quantity set name, a quantity name and a quantity type to the identity values that
    ''' the base constructor receives.
    ''' </summary>
    Public Class AddElementQuantityIdentityToCube
        Inherits AddIdentityToCubeBase

        Public ReadOnly Property ElementQuantitySetNameValue As String
        Public ReadOnly Property ElementQuantityNameValue As String
        Public ReadOnly Property ElementQuantityTypeValue As String

        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                ' The base rule is checked first, so an item that fails it is rejected before the
                ' quantity names are looked at.
                If Not MyBase.IsValid Then Return False
                ' On top of the base rule, set name and quantity name are required; the quantity
                ' type may be empty.
                If String.IsNullOrEmpty(ElementQuantitySetNameValue) OrElse String.IsNullOrEmpty(ElementQuantityNameValue) Then Return False
                Return True
            End Get
        End Property

        ''' <summary>
        ''' The quantity arguments are stored as given, with no trimming or null checks; empty names
        ''' are caught only later by IsValid.
        ''' </summary>
        Public Sub New(identitySourceKey As String, identityKey As String, name As String, description As String, reference As String, quantitySetName As String, quantityName As String, quantityType As String)
            MyBase.New(identitySourceKey, identityKey, name, description, reference)
            ' Read-only auto properties can only be set through their backing fields here in the
            ' constructor.
            _ElementQuantitySetNameValue = quantitySetName
            _ElementQuantityNameValue = quantityName
            _ElementQuantityTypeValue = quantityType
        End Sub
    End Class
End Namespace
