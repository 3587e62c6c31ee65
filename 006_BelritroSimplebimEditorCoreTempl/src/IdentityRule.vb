' Holds one identity rule: an identity name, the property set and property it targets, a list of
' IdentityPart items, a description and an on/off flag. Apart from IsEnabled, each value is
' exposed read-only over a private field.
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.Settings


Friend NotInheritable Class IdentityRule
    Inherits Rules.Common.PropertiesEnrichmentRuleBase

    Private _parts As List(Of IdentityPart)
    Private _identityName As String
    Private _propertySetName As String
    Private _propertyName As String
    Private _description As String
    Private _isEnabled As Boolean

    ''' <summary>
    ''' IsEnabled is the only property with a setter, so it can be switched without touching the
    ''' rule's other data.
    ''' </summary>
    Friend Property IsEnabled As Boolean
        Get
            Return _isEnabled
        End Get
        Set(value As Boolean)
            _isEnabled = value
        End Set
    End Property

    Friend ReadOnly Property IsValid As Boolean
        Get
            ' A rule is valid only when all three names are non-empty and Parts holds at least one
            ' item. For example, a rule with all three names but zero parts returns False. Or,
            ' unlike OrElse, evaluates all four tests, so _parts.Count is read even when a name is
            ' already empty.
            If String.IsNullOrEmpty(IdentityName) Or String.IsNullOrEmpty(PropertySetName) Or String.IsNullOrEmpty(PropertyName) Or _parts.Count = 0 Then
                Return False
            End If
            Return True
        End Get
    End Property

    Friend ReadOnly Property Description As String
        Get
            Return _description
        End Get
    End Property

    Friend ReadOnly Property Parts As List(Of IdentityPart)
        Get
            Return _parts
        End Get
    End Property

    Friend ReadOnly Property PropertyName As String
        Get
            Return _propertyName
        End Get
    End Property

    Friend ReadOnly Property IdentityName As String
        Get
            Return _identityName
        End Get
    End Property

    Friend ReadOnly Property PropertySetName As String
        Get
            Return _propertySetName
        End Get
    End Property

End Class
