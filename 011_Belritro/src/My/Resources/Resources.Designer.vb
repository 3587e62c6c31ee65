' The texts of part 011 (My/Resources/Resources.resx), missing from the first commit: plain wording made
' from each name; the source URIs are URNs so that New Uri(...) parses them. Identities.IdentificationSources.vb reads them
' as My.Resources.*, Units.vb as Resources.Strings.*; both names bind inside this namespace.
Namespace Belritro.Simplebim.Developer.Core.Libraries.DC.My.Resources

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Belritro.Simplebim.Developer.Core.Libraries.DC.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property Identities_IdentificationSourceGuid() As String
            Get
                Return ResourceManager.GetString("Identities_IdentificationSourceGuid", Culture)
            End Get
        End Property

        Friend ReadOnly Property Identities_IdentificationSourceName() As String
            Get
                Return ResourceManager.GetString("Identities_IdentificationSourceName", Culture)
            End Get
        End Property

        Friend ReadOnly Property Identities_IdentificationSourceUri() As String
            Get
                Return ResourceManager.GetString("Identities_IdentificationSourceUri", Culture)
            End Get
        End Property

        Friend ReadOnly Property Identities_IsoIdentificationSourceName() As String
            Get
                Return ResourceManager.GetString("Identities_IsoIdentificationSourceName", Culture)
            End Get
        End Property

        Friend ReadOnly Property Identities_IsoIdentificationSourceUri() As String
            Get
                Return ResourceManager.GetString("Identities_IsoIdentificationSourceUri", Culture)
            End Get
        End Property

        Friend ReadOnly Property Identities_15004_3IdentificationSourceGuid() As String
            Get
                Return ResourceManager.GetString("Identities_15004_3IdentificationSourceGuid", Culture)
            End Get
        End Property

        Friend ReadOnly Property Identities_15004_3IdentificationSourceName() As String
            Get
                Return ResourceManager.GetString("Identities_15004_3IdentificationSourceName", Culture)
            End Get
        End Property

        Friend ReadOnly Property Identities_15004_3IdentificationSourceUri() As String
            Get
                Return ResourceManager.GetString("Identities_15004_3IdentificationSourceUri", Culture)
            End Get
        End Property

    End Module

End Namespace

Namespace Belritro.Simplebim.Developer.Core.Libraries.DC

    Friend NotInheritable Class Resources

        Friend NotInheritable Class Strings

            Friend Shared ReadOnly Property UnitName_None() As String
                Get
                    Return Global.Belritro.Simplebim.Developer.Core.Libraries.DC.My.Resources.ResourceManager.GetString("UnitName_None", Global.Belritro.Simplebim.Developer.Core.Libraries.DC.My.Resources.Culture)
                End Get
            End Property

            Private Sub New()
            End Sub
        End Class

        Private Sub New()
        End Sub
    End Class

End Namespace
