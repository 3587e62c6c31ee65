Namespace Belritro.simplebim.Developer.Desktop.Frame
''' <summary>
''' Enthält alle Informationen, die Enthalten sein müssen, um ein <see cref="T:Belritro.simplebim.Developer.Core.Module"/> in der Applikation anzupassen.
''' </summary>
Public Class ModuleConfiguration

	''' <summary>
	''' Erstellt eine neue Instanz der ModuleConfiguration-Klasse.
	''' </summary>
	Friend Sub New()
		' All four collections start non-null so the getters and lookups never have to check for
		' Nothing.
		Me._blockedAssemblies = New List(Of String)()
		Me._blockedModules = New List(Of String)()
		Me._moduleConfigurations = New Dictionary(Of String, Belritro.simplebim.Developer.Core.ModuleConfiguration)()
		Me._defaultLegacyModuleConfigurations = New Dictionary(Of Guid, String)()
	End Sub

	Private _blockedAssemblies As List(Of String)
	''' <summary>
	''' Legt eine Liste mit allen blockierten Modul-Assemblies fest.
	''' </summary>
	''' <param name="list">Die Liste, die blockierte Modul-Assemblies enthält.</param>
	Friend Sub SetBlockedAssemblies(list As List(Of String))
		' The given list is kept by reference, so later changes by the caller show up in
		' BlockedAssemblies; Nothing becomes an empty list.
		If (list Is Nothing) Then
			Me._blockedAssemblies = New List(Of String)()
		Else
			Me._blockedAssemblies = list
		End If
	End Sub
	''' <summary>
	''' Ruft eine Liste ab, die Namen der blockierten Modul-Assemblies enthält.
	''' </summary>
	''' <returns>Eine schreibgeschützte Liste mit den blockierten Modul-Assemblies.</returns>
	Public ReadOnly Property BlockedAssemblies As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
		Get
			' Returns a new read-only wrapper over the live list, so later calls to
			' SetBlockedAssemblies or changes to the caller's list are visible.
			Return Me._blockedAssemblies.AsReadOnly()
		End Get
	End Property

	Private _blockedModules As List(Of String)
	''' <summary>
	''' Legt eine Liste mit allen blockierten Modul-Gruppen fest.
	''' </summary>
	''' <param name="list">Die Liste, die blockierte Module enthält.</param>
	Friend Sub SetBlockedModules(list As List(Of String))
		' Same rule as SetBlockedAssemblies: the list is kept by reference and Nothing becomes an
		' empty list.
		If (list Is Nothing) Then
			Me._blockedModules = New List(Of String)()
		Else
			Me._blockedModules = list
		End If
	End Sub
	''' <summary>
	''' Ruft eine Liste ab, die Namen der blockierten Modul-Gruppen enthält.
	''' </summary>
	''' <returns>Eine schreibgeschützte Liste mit den blockierten Modulen.</returns>
	Public ReadOnly Property BlockedModules As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
		Get
			Return Me._blockedModules.AsReadOnly()
		End Get
	End Property

	Private _moduleConfigurations As Dictionary(Of String, Belritro.simplebim.Developer.Core.ModuleConfiguration)
	''' <summary>
	''' Fügt eine Modulkonfiguration hinzu oder ersetzt eine vorhandene Modulkonfiguration mit gleichem Schlüsselnamen.
	''' </summary>
	''' <param name="key">Der Schlüsselname des NamedModuleConfigurations-Elements.</param>
	''' <param name="value">Die <see cref="T:Belritro.simplebim.Developer.Core.ModuleConfiguration"/>-Instanz des NamedModuleConfigurations-Elements.</param>
	Public Sub AddNamedModuleConfiguration(key As String, value As Belritro.simplebim.Developer.Core.ModuleConfiguration)
		' Assigning through the indexer replaces an existing entry instead of throwing on a
		' duplicate key; a Nothing key throws ArgumentNullException.
		Me._moduleConfigurations(key) = value
	End Sub
	''' <summary>
	''' Entfernt eine Modulkonfiguration.
	''' </summary>
	''' <param name="key">Der Schlüsselname, nach dem das benamte Modulkonfigurationselement gesucht wird.</param>
	''' <returns>True, wenn das Element entfernt wurde oder sonst False.</returns>
	Public Function RemoveNamedModuleConfiguration(key As String) As Boolean
		' Mappings in _defaultLegacyModuleConfigurations that use this name are left in place and
		' simply stop resolving.
		Return Me._moduleConfigurations.Remove(key)
	End Function
	''' <summary>
	''' Findet heraus, ob ein Konfigurationselement mit einem bestimmten Schlüsselnamen in der Liste vorkommt.
	''' </summary>
	''' <param name="key">Der Schlüsselname, nach dem das benamte Modulkonfigurationselement gesucht wird.</param>
	''' <returns>True, wenn der Schlüssel vorkommt, sonst False.</returns>
	Public Function HasNamedModuleConfiguration(key As String) As Boolean
		Return Me._moduleConfigurations.ContainsKey(key)
	End Function
	''' <summary>
	''' Ruft ein benamtes Konfigurationselement mit einem angegebenen Schlüsselnamen aus der Liste ab.
	''' </summary>
	''' <param name="key">Der Schlüsselname, nach dem das benamte Modulkonfigurationselement gesucht wird.</param>
	''' <returns>Die <see cref="T:Belritro.simplebim.Developer.Core.ModuleConfiguration"/>-Instanz, die mit einem Schlüsselnamen in der Liste gespeichert ist.</returns>
	Public Function GetNamedModuleConfiguration(key As String) As Belritro.simplebim.Developer.Core.ModuleConfiguration
		' Throws KeyNotFoundException for an unknown key; TryGetNamedModuleConfiguration avoids
		' that.
		Return Me._moduleConfigurations(key)
	End Function
	''' <summary>
	''' Versucht, ein benamtes Konfigurationselement aus der Liste abzufragen.
	''' </summary>
	''' <param name="key">Der Schlüsselname, nach dem das benamte Modulkonfigurationselement gesucht wird.</param>
	''' <param name="value">Eine <see cref="T:Belritro.simplebim.Developer.Core.ModuleConfiguration"/>-Instanz, die mit dem Schlüsselnamen in der Liste gespeichert ist.</param>
	''' <returns>True, wenn das Element mit dem Schlüssel entnommen werden konnte, sonst False.</returns>
	Public Function TryGetNamedModuleConfiguration(key As String, ByRef value As Belritro.simplebim.Developer.Core.ModuleConfiguration) As Boolean
		Return Me._moduleConfigurations.TryGetValue(key, value)
	End Function

	Private _defaultLegacyModuleConfigurations As Dictionary(Of Guid, String)
	''' <summary>
	''' Ordnet einem Modulschlüssel den Schlüsselnamen einer benamten Modulkonfiguration zu.
	''' </summary>
	''' <param name="key">Der Schlüssel zur Identifikation des Moduls.</param>
	''' <param name="value">Der Schlüsselname der zugeordneten benamten Modulkonfiguration.</param>
	Public Sub AddDefaultModuleConfiguration(key As Guid, value As String)
		' Assigning through the indexer replaces an existing mapping, and the name is not checked
		' here, so it may point to a configuration added later or never.
		Me._defaultLegacyModuleConfigurations(key) = value
	End Sub
	''' <summary>
	''' Entfernt ein Modulkompatibilitätselement.
	''' </summary>
	''' <param name="key">Der Schlüssel, nach dem das Modulkompatibilitätselement gesucht wird.</param>
	''' <returns>True, wenn das Element entfernt wurde oder sonst False.</returns>
	Public Function RemoveDefaultModuleConfiguration(key As Guid) As Boolean
		Return Me._defaultLegacyModuleConfigurations.Remove(key)
	End Function
	''' <summary>
	''' Findet heraus, ob zu einem bestimmten Schlüssel eine zugeordnete benamte Modulkonfiguration vorhanden ist.
	''' </summary>
	''' <param name="key">Der Schlüssel, nach dem das Modulkompatibilitätselement gesucht wird.</param>
	''' <returns>True, wenn der Schlüssel vorkommt und die zugeordnete Modulkonfiguration vorhanden ist, sonst False.</returns>
	Public Function HasDefaultModuleConfiguration(key As Guid) As Boolean
		' True only when the Guid is mapped and the mapped name still exists as a named
		' configuration, so a mapping left behind after RemoveNamedModuleConfiguration counts as
		' absent.
		Dim value As String = Nothing
		If Me._defaultLegacyModuleConfigurations.TryGetValue(key, value) = False Then
			Return False
		End If
		Return Me._moduleConfigurations.ContainsKey(value)
	End Function
	''' <summary>
	''' Ruft die einem angegebenen Schlüssel zugeordnete benamte Modulkonfiguration ab.
	''' </summary>
	''' <param name="key">Der Schlüssel, nach dem das Modulkompatibilitätselement gesucht wird.</param>
	''' <returns>Die zugeordnete <see cref="T:Belritro.simplebim.Developer.Core.ModuleConfiguration"/>-Instanz.</returns>
	Public Function GetDefaultModuleConfiguration(key As Guid) As Belritro.simplebim.Developer.Core.ModuleConfiguration
		' Throws KeyNotFoundException if the Guid is unmapped or the mapped name has no named
		' configuration.
		Dim c As String = Me._defaultLegacyModuleConfigurations(key)
		Return Me._moduleConfigurations(c)
	End Function
	''' <summary>
	''' Versucht, die einem Schlüssel zugeordnete benamte Modulkonfiguration abzufragen.
	''' </summary>
	''' <param name="key">Der Schlüssel, nach dem das Modulkompatibilitätselement gesucht wird.</param>
	''' <param name="value">Die zugeordnete <see cref="T:Belritro.simplebim.Developer.Core.ModuleConfiguration"/>-Instanz.</param>
	''' <returns>True, wenn das Element mit dem Schlüssel entnommen werden konnte, sonst False.</returns>
	Public Function TryGetDefaultModuleConfiguration(key As Guid, ByRef value As Belritro.simplebim.Developer.Core.ModuleConfiguration) As Boolean
		' Returns False at whichever lookup misses: a missing Guid leaves value untouched, while a
		' missing named configuration sets value to Nothing.
		Dim c As String = Nothing
		If Me._defaultLegacyModuleConfigurations.TryGetValue(key, c) = False Then
			Return False
		End If
		Return Me._moduleConfigurations.TryGetValue(c, value)
	End Function

End Class
End Namespace
