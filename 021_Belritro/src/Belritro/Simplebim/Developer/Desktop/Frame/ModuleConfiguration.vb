Imports System.Collections.ObjectModel

Namespace Belritro.Simplebim.Developer.Desktop.Frame

    ''' <summary>
    ''' Provides module configuration for Simplebim.Developer.Desktop.Frame.
    ''' </summary>
    Public Class ModuleConfiguration

        ''' <summary>
        ''' Both lists start empty, so the read-only properties can be read before any setter runs.
        ''' </summary>
        Friend Sub New()

            MyBase.New()

            Me._BlockedAssemblies = New List(Of String)()
            Me._BlockedModules = New List(Of String)()

        End Sub

        Private _BlockedAssemblies As List(Of String)

        ''' <summary>
        ''' Changes the list of assemblies that are not be integrated into the application. 
        ''' A blocked assembly will not integrate rationale modules or extensions for the application.
        ''' </summary>
        ''' <param name="value">The new list of blocked assemblies. A blocked assembly will not integrate rationale modules or extensions for the application.</param>
        Friend Sub SetBlockedAssemblies(value As List(Of String))

            ' A Nothing argument becomes an empty list, so BlockedAssemblies never fails on a
            ' missing list.
            If value Is Nothing Then

                Me._BlockedAssemblies = New List(Of String)()

            Else

                ' The list is kept as passed, not copied, so later changes by the caller show
                ' through BlockedAssemblies.
                Me._BlockedAssemblies = value

            End If

        End Sub

        ''' <summary>
        ''' Get the list of assemblies that are not be integrated into the application. 
        ''' A blocked assembly will not integrate rationale modules or extensions for the application.
        ''' </summary>
        Public ReadOnly Property BlockedAssemblies As ReadOnlyCollection(Of String)
            Get

                ' Each call wraps the live list, so a view taken earlier still reflects later
                ' changes to that same list.
                Return Me._BlockedAssemblies.AsReadOnly()

            End Get
        End Property

        Private _BlockedModules As List(Of String)

        ''' <summary>
        ''' Changes the list of modules that are not be integrated into the application. 
        ''' </summary>
        ''' <param name="value">The new list of blocked modules</param>
        Friend Sub SetBlockedModules(value As List(Of String))

            ' A Nothing argument becomes an empty list, so BlockedModules never fails on a missing
            ' list.
            If value Is Nothing Then

                Me._BlockedModules = New List(Of String)()

            Else

                Me._BlockedModules = value

            End If

        End Sub

        ''' <summary>
        ''' Gets the list of modules that are not be integrated into the application. 
        ''' </summary>
        Public ReadOnly Property BlockedModules As ReadOnlyCollection(Of String)
            Get

                Return Me._BlockedModules.AsReadOnly()

            End Get
        End Property

        ''' <summary>
        ''' Keys use the default string comparer, so lookups are case-sensitive and a Nothing key
        ''' throws.
        ''' </summary>
        Private _NamedConfigurations As New Dictionary(Of String, Simplebim.Developer.Core.ModuleConfiguration)

        ''' <summary>
        ''' Adds a configuration value with the specified key and value.
        ''' </summary>
        ''' <param name="key">The key of the value.</param>
        ''' <param name="value">The value of the element to add. </param>
        Public Sub AddNamedModuleConfiguration(key As String, value As Simplebim.Developer.Core.ModuleConfiguration)

            ' Assigning through the indexer replaces the value of an existing key instead of
            ' throwing on a duplicate, as Add would.
            Me._NamedConfigurations(key) = value

        End Sub

        ''' <summary>
        ''' Removes the configuration value with the specified key from the dictionary.
        ''' </summary>
        ''' <param name="key">The key of the configuration value to remove. </param>
        ''' <returns>True if the element is successfully found and removed; otherwise, false. This method returns false if key is not found.</returns>
        Public Function RemoveNamedModuleConfiguration(key As String) As Boolean

            ' Default entries that name this key are not removed, so their lookups then miss.
            Return Me._NamedConfigurations.Remove(key)

        End Function

        ''' <summary>
        ''' Determines whether the dictionary contains the specified key.
        ''' </summary>
        ''' <param name="key">The key to locate in the dictionary.</param>
        ''' <returns>True if the dictionary contains an element with the specified key; otherwise, false.</returns>
        Public Function HasNamedModuleConfiguration(key As String) As Boolean

            Return Me._NamedConfigurations.ContainsKey(key)

        End Function

        ''' <summary>
        ''' Gets the value associated with the specified key.
        ''' </summary>
        ''' <param name="key">The key of the value to get.</param>
        ''' <returns>The value associated with the specified key.</returns>
        Public Function GetNamedModuleConfiguration(key As String) As Simplebim.Developer.Core.ModuleConfiguration

            ' Throws KeyNotFoundException when the key is absent. Use
            ' TryGetNamedModuleConfiguration when absence is expected.
            Return Me._NamedConfigurations(key)

        End Function

        ''' <summary>
        ''' Gets the value associated with the specified key.
        ''' </summary>
        ''' <param name="key">The key of the value to get.</param>
        ''' <param name="value">When this method returns, contains the value associated with the specified key, if the key is found; otherwise, the default value for the type of the value parameter.</param>
        ''' <returns>True if the dictionary contains an element with the specified key; otherwise, false.</returns>
        Public Function TryGetNamedModuleConfiguration(key As String, ByRef value As Simplebim.Developer.Core.ModuleConfiguration) As Boolean

            Return Me._NamedConfigurations.TryGetValue(key, value)

        End Function

        ''' <summary>
        ''' Maps a module identifier to a key in _NamedConfigurations, not to a configuration
        ''' itself. The named entry may be absent.
        ''' </summary>
        Private _DefaultConfigurations As New Dictionary(Of Guid, String)

        ''' <summary>
        ''' Adds a configuration value with the specified key and value.
        ''' </summary>
        ''' <param name="key">The key of the value.</param>
        ''' <param name="value">The value of the element to add. </param>
        Public Sub AddDefaultModuleConfiguration(key As Guid, value As String)

            ' The named key is not checked here, so it can be registered before or after the named
            ' configuration.
            Me._DefaultConfigurations(key) = value

        End Sub

        ''' <summary>
        ''' Removes the configuration value with the specified key from the dictionary.
        ''' </summary>
        ''' <param name="key">The key of the configuration value to remove. </param>
        ''' <returns>True if the element is successfully found and removed; otherwise, false. This method returns false if key is not found.</returns>
        Public Function RemoveDefaultModuleConfiguration(key As Guid) As Boolean

            Return Me._DefaultConfigurations.Remove(key)

        End Function

        ''' <summary>
        ''' Determines whether the dictionary contains the specified key.
        ''' </summary>
        ''' <param name="key">The key to locate in the dictionary.</param>
        ''' <returns>True if the dictionary contains an element with the specified key; otherwise, false.</returns>
        Public Function HasDefaultModuleConfiguration(key As Guid) As Boolean

            Dim namedKey As String

            ' True only when the identifier is mapped and the named configuration it points to
            ' also exists.
            If Me._DefaultConfigurations.TryGetValue(key, namedKey) Then

                ' A mapping stored with a Nothing name makes ContainsKey throw here.
                Return Me._NamedConfigurations.ContainsKey(namedKey)
            Else

                Return False

            End If

        End Function

        ''' <summary>
        ''' Gets the value associated with the specified key.
        ''' </summary>
        ''' <param name="key">The key of the value to get.</param>
        ''' <returns>The value associated with the specified key.</returns>
        Public Function GetDefaultModuleConfiguration(key As Guid) As Simplebim.Developer.Core.ModuleConfiguration

            ' Throws KeyNotFoundException when the identifier has no mapping.
            Dim namedKey As String = Me._DefaultConfigurations(key)

            ' Throws KeyNotFoundException when the mapped name has no named configuration, for
            ' example after RemoveNamedModuleConfiguration.
            Return Me._NamedConfigurations(namedKey)

        End Function

        ''' <summary>
        ''' Gets the value associated with the specified key.
        ''' </summary>
        ''' <param name="key">The key of the value to get.</param>
        ''' <param name="value">When this method returns, contains the value associated with the specified key, if the key is found; otherwise, the default value for the type of the value parameter.</param>
        ''' <returns>True if the dictionary contains an element with the specified key; otherwise, false.</returns>
        Public Function TryGetDefaultModuleConfiguration(key As Guid, ByRef value As Simplebim.Developer.Core.ModuleConfiguration) As Boolean

            Dim namedKey As String

            ' Returns False when either lookup misses. Both the identifier mapping and the named
            ' entry must exist.
            If Me._DefaultConfigurations.TryGetValue(key, namedKey) Then

                Return Me._NamedConfigurations.TryGetValue(namedKey, value)
            Else

                Return False

            End If

        End Function

    End Class

End Namespace
