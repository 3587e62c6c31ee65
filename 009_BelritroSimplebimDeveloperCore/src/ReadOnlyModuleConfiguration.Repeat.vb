''' <summary>
''' Wraps a module configuration behind lookups and enumeration only, with no way to change it. The
''' constructor builds a fresh ModuleConfiguration and hands it to the source's Copy, so every later
''' query goes to an instance that nothing outside this class holds. The non-generic enumerator
''' forwards to the generic one.
''' </summary>
Public Class ReadOnlyModuleConfiguration
	Implements IEnumerable(Of ModuleConfigurationItem)

	Private ReadOnly _config As ModuleConfiguration

	Friend Sub New(ByVal config As ModuleConfiguration)
		_config = New ModuleConfiguration()
		config.Copy(_config)
	End Sub

	Public Function Contains(ByVal key As String) As Boolean
		Return _config.Contains(key)
	End Function

	Public Function Contains(ByVal key As String, ByVal value As String) As Boolean
		Return _config.Contains(key, value)
	End Function

	Public Function TryGetValue(ByVal key As String, ByRef value As String) As Boolean
		Return _config.TryGetValue(key, value)
	End Function

	Public Function GetEnumerator() As IEnumerator(Of ModuleConfigurationItem) Implements IEnumerable(Of ModuleConfigurationItem).GetEnumerator
		Return _config.GetEnumerator()
	End Function

	Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
		Return CType(Me, IEnumerable(Of ModuleConfigurationItem)).GetEnumerator()
	End Function
End Class
