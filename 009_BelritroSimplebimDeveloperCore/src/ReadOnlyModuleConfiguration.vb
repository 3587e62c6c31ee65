Imports System.Collections
Imports System.Collections.Generic

''' <summary>ReadOnlyModuleConfiguration provides generic configuration information for plugins.</summary>
Public Class ReadOnlyModuleConfiguration
    Implements IEnumerable(Of ModuleConfigurationItem)

    ''' <summary>
    ''' Only lookups and enumeration are exposed over this field; nothing here changes it.
    ''' </summary>
    Private ReadOnly _innerConfig As ModuleConfiguration

    ''' <summary>Creates a new ReadOnlyModuleConfiguration based on a ModuleConfiguration.</summary>
    Friend Sub New(config As ModuleConfiguration)

        ' A new ModuleConfiguration is filled through Copy instead of keeping the caller's
        ' instance, so this class holds no reference to the object passed in.
        _innerConfig = New ModuleConfiguration()
        config.Copy(_innerConfig)
    End Sub

    ''' <summary>
    ''' Returns true if there is item with specified key in the Configuration.
    ''' </summary>
    ''' <param name="key">Key to search</param>
    ''' <returns>Search result</returns>
    Public Function Contains(key As String) As Boolean
        Return _innerConfig.Contains(key)
    End Function

    ''' <summary>
    ''' Returns true if there is item with specified key and specified value in the Configuration.
    ''' </summary>
    ''' <param name="key">Key to search</param>
    ''' <param name="value">Value to search</param>
    ''' <returns>Search result</returns>
    Public Function Contains(key As String, value As String) As Boolean
        Return _innerConfig.Contains(key, value)
    End Function

    ''' <summary>
    ''' Returns the value for specified variable in ByRef string. The result is false if the value was not found.
    ''' </summary>
    ''' <param name="key">Variable name</param>
    ''' <param name="value">Value, or empty if not found</param>
    Public Function TryGetValue(key As String, ByRef value As String) As Boolean
        Return _innerConfig.TryGetValue(key, value)
    End Function

    Public Function GetEnumerator() As IEnumerator(Of ModuleConfigurationItem) Implements IEnumerable(Of ModuleConfigurationItem).GetEnumerator
        ' Enumeration goes straight to the inner configuration's items.
        Return _innerConfig.GetEnumerator()
    End Function

    Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        ' The non-generic enumerator delegates to the generic one, so both walk the same
        ' items.
        Return GetEnumerator()
    End Function
End Class
