' Keeps a module's settings as strings in a ModuleConfiguration and reads them as on/off flags,
' visibility flags and plain strings. Defaults for those reads are taken from the same
' configuration. Once the configuration holds its initial values, ResolveDefaults snapshots each
' value into Defaults and decodes the flag constants into Keys and Vis. IsOn, IsVisible and
' GetStringOrDefault then read, and SetOnOff, SetVisibleHidden and SetOrRemoveString write. The
' flag constants combine an on/off part and a visibility part, either of which may be absent, and
' each setter swaps one part while keeping the other. Changes reported by the configuration are
' forwarded as ConfigurationValueChanged.
Imports Belritro.Simplebim.Developer.Application

Namespace Belritro.Simplebim.Developer.Core.Libraries.DC

    Public MustInherit Class configBase
#Region "Initialization method"
        ''' <summary>
        ''' All three lookup dictionaries compare keys with the current culture ignoring case, so
        ''' keys differing only in letter case share one default.
        ''' </summary>
        Protected Sub New()
            _configuration = New ModuleConfiguration
            Keys = New Dictionary(Of String, bolPropaceKlic)(StringComparer.CurrentCultureIgnoreCase)
            Vis = New Dictionary(Of String, bolPropaceViditelnost)(StringComparer.CurrentCultureIgnoreCase)
            Defaults = New Dictionary(Of String, String)(StringComparer.CurrentCultureIgnoreCase)
        End Sub
#End Region
#Region "Access to private fields in derived classes"
        ''' <summary>
        ''' Raised for additions, value changes and removals in Configuration, carrying the affected
        ''' item; the sender is this object, not the ModuleConfiguration.
        ''' </summary>
        Public Event ConfigurationValueChanged(sender As configBase, e As ConfigurationChangedEventArgs)
        Private WithEvents _configuration As ModuleConfiguration
        Private Sub _configuration_ItemValueChanged(sender As ModuleConfiguration, e As ModuleConfigurationItemEventArgs) Handles _configuration.ItemValueChanged
            RaiseEvent ConfigurationValueChanged(Me, New ConfigurationChangedEventArgs(e.Item))
        End Sub
        Private Sub _configuration_ItemAdded(sender As ModuleConfiguration, e As ModuleConfigurationItemEventArgs) Handles _configuration.ItemAdded
            RaiseEvent ConfigurationValueChanged(Me, New ConfigurationChangedEventArgs(e.Item))
        End Sub
        ''' <summary>
        ''' Removals raise ConfigurationValueChanged, so a key dropped by SetOrRemoveString is
        ''' reported. Clears raise no ConfigurationValueChanged.
        ''' </summary>
        Private Sub _configuration_ItemRemoved(sender As ModuleConfiguration, e As ModuleConfigurationItemEventArgs) Handles _configuration.ItemRemoved
            RaiseEvent ConfigurationValueChanged(Me, New ConfigurationChangedEventArgs(e.Item))
        End Sub
        Private Sub _configuration_ItemsCleared(sender As ModuleConfiguration, e As EventArgs) Handles _configuration.ItemsCleared
        End Sub
        ''' <summary>
        ''' Exposes the live configuration: changes made through it reach the same handlers as the
        ''' setters below, but they never touch Defaults, Keys or Vis.
        ''' </summary>
        Public ReadOnly Property Configuration() As ModuleConfiguration
            Get
                Return _configuration
            End Get
        End Property
#End Region
#Region "Loading defaults"
        ''' <summary>
        ''' Only items present when this runs become defaults. Every item is copied into Defaults,
        ''' and recognised flag constants are decoded into Keys and Vis: CONFIG_OFF_WARN gives IsOff
        ''' plus Visible, while CONFIG_ON gives IsOn with no Vis entry. CONFIG_WARN, CONFIG_OFF_VH
        ''' and other strings go only to Defaults. Dictionary.Add throws ArgumentException on an
        ''' existing key, so a second call on the same instance throws.
        ''' </summary>
        Protected Sub ResolveDefaults()
            For Each item In _configuration
                Defaults.Add(item.Key, item.Value)
                If item.Value = CONFIG_ON Then
                    Keys.Add(item.Key, bolPropaceKlic.IsOn)
                ElseIf item.Value = CONFIG_ON_VH Then
                    Keys.Add(item.Key, bolPropaceKlic.IsOn)
                    Vis.Add(item.Key, bolPropaceViditelnost.Visible)
                ElseIf item.Value = CONFIG_ON_ERR Then
                    Keys.Add(item.Key, bolPropaceKlic.IsOn)
                    Vis.Add(item.Key, bolPropaceViditelnost.Hidden)
                ElseIf item.Value = CONFIG_OFF Then
                    Keys.Add(item.Key, bolPropaceKlic.IsOff)
                ElseIf item.Value = CONFIG_OFF_WARN Then
                    Keys.Add(item.Key, bolPropaceKlic.IsOff)
                    Vis.Add(item.Key, bolPropaceViditelnost.Visible)
                ElseIf item.Value = CONFIG_OFF_ERR Then
                    Keys.Add(item.Key, bolPropaceKlic.IsOff)
                    Vis.Add(item.Key, bolPropaceViditelnost.Hidden)
                End If
            Next
        End Sub
#End Region
#Region "Bool properties of the tool"
        Private Enum bolPropaceKlic
            IsOn = 1
            IsOff
        End Enum
        Private Enum bolPropaceViditelnost
            Visible = 1
            Hidden
        End Enum
        ''' <summary>
        ''' Nothing in this class writes these three dictionaries except ResolveDefaults: Keys holds
        ''' the on/off part, Vis the visibility part and Defaults the raw string of each item.
        ''' </summary>
        Private Keys As Dictionary(Of String, bolPropaceKlic)
        Private Vis As Dictionary(Of String, bolPropaceViditelnost)
        Private Defaults As Dictionary(Of String, String)
#Region "Simple on/off properties"
        ''' <summary>
        ''' With no current value, the resolved default decides, and a key with neither is off. With
        ''' a value and an on default, anything but an off constant counts as on; with an off
        ''' default or no default, an on constant is needed. For example, a stored CONFIG_WARN reads
        ''' True when the default was CONFIG_ON_VH but False when it was CONFIG_OFF.
        ''' </summary>
        Protected Function IsOn(key As String) As Boolean
            Dim value As String = Nothing
            _configuration.TryGetValue(key, value)
            Dim kvp As bolPropaceKlic
            If value Is Nothing AndAlso Not Keys.TryGetValue(key, kvp) Then
                Return False
            ElseIf value Is Nothing AndAlso Keys.TryGetValue(key, kvp) Then
                Select Case kvp
                    Case bolPropaceKlic.IsOn : Return True
                    Case Else : Return False
                End Select
            End If
            ' Reached only when a value exists; the earlier conditions short-circuited before
            ' calling Keys.TryGetValue, so this call is what loads kvp when a default exists.
            If value IsNot Nothing AndAlso Not Keys.TryGetValue(key, kvp) Then
                kvp = bolPropaceKlic.IsOff
            End If
            Select Case kvp
                Case bolPropaceKlic.IsOn : Return value <> CONFIG_OFF AndAlso value <> CONFIG_OFF_WARN AndAlso value <> CONFIG_OFF_ERR
                Case Else : Return value = CONFIG_ON OrElse value = CONFIG_ON_VH OrElse value = CONFIG_ON_ERR
            End Select
        End Function
        ''' <summary>
        ''' Writes a constant that changes only the on/off part, keeping the visibility part of what
        ''' is stored. If the stored value is already in the requested state, nothing is written, so
        ''' no change event comes from this call.
        ''' </summary>
        Protected Sub SetOnOff(key As String, value As Boolean)
            Dim current As String = Nothing
            ' With no current value, the Vis default picks the visible or hidden variant; keys
            ' without a visibility default get plain CONFIG_ON or CONFIG_OFF.
            If Not _configuration.TryGetValue(key, current) Then
                Dim kvp As bolPropaceViditelnost
                If Vis.TryGetValue(key, kvp) Then
                    If value Then
                        Select Case kvp
                            Case bolPropaceViditelnost.Visible : _configuration.Add(key, CONFIG_ON_VH)
                            Case bolPropaceViditelnost.Hidden : _configuration.Add(key, CONFIG_ON_ERR)
                        End Select
                    Else
                        Select Case kvp
                            Case bolPropaceViditelnost.Visible : _configuration.Add(key, CONFIG_OFF_WARN)
                            Case bolPropaceViditelnost.Hidden : _configuration.Add(key, CONFIG_OFF_ERR)
                        End Select
                    End If
                Else
                    If value Then
                        _configuration.Add(key, CONFIG_ON)
                    Else
                        _configuration.Add(key, CONFIG_OFF)
                    End If
                End If
            Else
                If current = CONFIG_ON Then
                    If Not value Then
                        _configuration.Add(key, CONFIG_OFF)
                    End If
                ElseIf current = CONFIG_ON_VH Then
                    If Not value Then
                        _configuration.Add(key, CONFIG_OFF_WARN)
                    End If
                ElseIf current = CONFIG_ON_ERR Then
                    If Not value Then
                        _configuration.Add(key, CONFIG_OFF_ERR)
                    End If
                ElseIf current = CONFIG_OFF Then
                    If value Then
                        _configuration.Add(key, CONFIG_ON)
                    End If
                ElseIf current = CONFIG_OFF_WARN Then
                    If value Then
                        _configuration.Add(key, CONFIG_ON_VH)
                    End If
                ElseIf current = CONFIG_OFF_ERR Then
                    If value Then
                        _configuration.Add(key, CONFIG_ON_ERR)
                    End If
                Else
                    ' CONFIG_WARN and CONFIG_OFF_VH carry a visibility but no on/off part, so
                    ' either request writes a new constant: CONFIG_WARN moves to the hidden pair
                    ' and CONFIG_OFF_VH to the visible pair. Any other stored string is left as it
                    ' is.
                    If current = CONFIG_WARN Then
                        If value Then
                            _configuration.Add(key, CONFIG_ON_ERR)
                        Else
                            _configuration.Add(key, CONFIG_OFF_ERR)
                        End If
                    ElseIf current = CONFIG_OFF_VH Then
                        If value Then
                            _configuration.Add(key, CONFIG_ON_VH)
                        Else
                            _configuration.Add(key, CONFIG_OFF_WARN)
                        End If
                    End If
                End If
            End If
        End Sub
#End Region
#Region "Property get/set can be difficult to decode always"
        ''' <summary>
        ''' Mirrors IsOn for visibility. With no value, the Vis default decides and a key with
        ''' neither is visible. With a value and a Visible or absent default, everything is visible
        ''' except CONFIG_WARN, CONFIG_ON_ERR and CONFIG_OFF_ERR; a Hidden default needs
        ''' CONFIG_OFF_VH, CONFIG_ON_VH or CONFIG_OFF_WARN. For example, plain CONFIG_ON stored
        ''' against a CONFIG_ON_ERR default reads hidden.
        ''' </summary>
        Protected Function IsVisible(key As String) As Boolean
            Dim value As String = Nothing
            _configuration.TryGetValue(key, value)
            Dim kvp As bolPropaceViditelnost
            If value Is Nothing AndAlso Not Vis.TryGetValue(key, kvp) Then
                Return True
            ElseIf value Is Nothing AndAlso Vis.TryGetValue(key, kvp) Then
                Select Case kvp
                    Case bolPropaceViditelnost.Visible : Return True
                    Case Else : Return False
                End Select
            End If
            ' As in IsOn, this TryGetValue is the one that loads kvp when a value exists, because
            ' the earlier conditions short-circuited.
            If value IsNot Nothing AndAlso Not Vis.TryGetValue(key, kvp) Then
                kvp = bolPropaceViditelnost.Visible
            End If
            Select Case kvp
                Case bolPropaceViditelnost.Visible : Return value <> CONFIG_WARN AndAlso value <> CONFIG_ON_ERR AndAlso value <> CONFIG_OFF_ERR
                Case Else : Return value = CONFIG_OFF_VH OrElse value = CONFIG_ON_VH OrElse value = CONFIG_OFF_WARN
            End Select
        End Function
        ''' <summary>
        ''' Changes only the visibility part, keeping the on/off part, so CONFIG_ON_VH becomes
        ''' CONFIG_ON_ERR when hiding. A missing key gets CONFIG_OFF_VH or CONFIG_WARN without
        ''' consulting any default; neither carries an on/off part, so IsOn still returns what its
        ''' default gives.
        ''' </summary>
        Protected Sub SetVisibleHidden(key As String, value As Boolean)
            Dim current As String = Nothing
            If Not _configuration.TryGetValue(key, current) Then
                If value Then
                    _configuration.Add(key, CONFIG_OFF_VH)
                Else
                    _configuration.Add(key, CONFIG_WARN)
                End If
            Else
                If current = CONFIG_OFF_VH Then
                    If Not value Then
                        _configuration.Add(key, CONFIG_WARN)
                    End If
                ElseIf current = CONFIG_ON_VH Then
                    If Not value Then
                        _configuration.Add(key, CONFIG_ON_ERR)
                    End If
                ElseIf current = CONFIG_OFF_WARN Then
                    If Not value Then
                        _configuration.Add(key, CONFIG_OFF_ERR)
                    End If
                ElseIf current = CONFIG_WARN Then
                    If value Then
                        _configuration.Add(key, CONFIG_OFF_VH)
                    End If
                ElseIf current = CONFIG_ON_ERR Then
                    If value Then
                        _configuration.Add(key, CONFIG_ON_VH)
                    End If
                ElseIf current = CONFIG_OFF_ERR Then
                    If value Then
                        _configuration.Add(key, CONFIG_OFF_WARN)
                    End If
                Else
                    ' CONFIG_ON and CONFIG_OFF have no visibility part, so both requests write a
                    ' new constant; unrecognised strings are left unchanged.
                    If current = CONFIG_ON Then
                        If value Then
                            _configuration.Add(key, CONFIG_ON_VH)
                        Else
                            _configuration.Add(key, CONFIG_ON_ERR)
                        End If
                    ElseIf current = CONFIG_OFF Then
                        If value Then
                            _configuration.Add(key, CONFIG_OFF_WARN)
                        Else
                            _configuration.Add(key, CONFIG_OFF_ERR)
                        End If
                    End If
                End If
            End If
        End Sub
#End Region
#End Region
#Region "Other config values"
        ''' <summary>
        ''' A stored value wins even when blank, because only a missing key falls through. Next
        ''' comes a non-blank value captured by ResolveDefaults, and last the caller's [default].
        ''' For example, after SetOrRemoveString(key, Nothing) removes the key, the string it held
        ''' when ResolveDefaults ran is returned again.
        ''' </summary>
        Protected Function GetStringOrDefault(key As String, [default] As String) As String
            Dim result As String = Nothing
            If Not Me.Configuration.TryGetValue(key, result) Then
                If Not Defaults.TryGetValue(key, result) Then
                    Return [default]
                ElseIf String.IsNullOrWhiteSpace(result) Then
                    Return [default]
                Else
                    Return result
                End If
            Else
                Return result
            End If
        End Function
        ''' <summary>
        ''' A blank value removes the key rather than storing it, so later reads through
        ''' GetStringOrDefault fall back to the resolved default instead of returning the blank.
        ''' </summary>
        Protected Sub SetOrRemoveString(key As String, value As String)
            If String.IsNullOrWhiteSpace(value) Then
                _configuration.Remove(key)
            Else
                _configuration.Add(key, value)
            End If
        End Sub
#End Region
    End Class

    ''' <summary>
    ''' Passed with ConfigurationValueChanged; its constructor is Friend, so only code in this
    ''' assembly creates it.
    ''' </summary>
    Public Class ConfigurationChangedEventArgs
        Inherits EventArgs
        Friend Sub New(item As ModuleConfigurationItem)
            Me.Item = item
        End Sub
        Public ReadOnly Property Item As ModuleConfigurationItem
    End Class

End Namespace
