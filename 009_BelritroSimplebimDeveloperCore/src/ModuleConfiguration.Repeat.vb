Imports System.Collections.ObjectModel

''' <summary>
''' A custom module configuration class that stores all parameters of a module in a key-value pair
''' </summary>
Public Class ModuleConfiguration
     Inherits KeyedCollection(Of String, ModuleConfigurationItem)

     ''' <summary>
     ''' Value that Override treats as an instruction to delete the key rather than as a real value.
     ''' </summary>
     Public Const CONFVALUE_REMOVE_KEY As String = "[REMOVE_KEY]"

     ''' <summary>
     ''' ItemAdded fires only for new keys, and ItemValueChanged only when an existing key gets a
     ''' different value. ItemRemoved comes from Remove and Override, and ItemsCleared from a Clear
     ''' that removed something.
     ''' </summary>
     Public Delegate Sub ItemAddedEventHandler(ByVal sender As ModuleConfiguration, ByVal e As ModuleConfigurationItemEventArgs)
     Public Event ItemAdded As ItemAddedEventHandler
   Public Delegate Sub ItemRemovedEventHandler(ByVal sender As ModuleConfiguration, ByVal e As ModuleConfigurationItemEventArgs)
     Public Event ItemRemoved As ItemRemovedEventHandler
   Public Delegate Sub ItemValueChangedEventHandler(ByVal sender As ModuleConfiguration, ByVal e As ModuleConfigurationItemEventArgs)
     Public Event ItemValueChanged As ItemValueChangedEventHandler
   Public Delegate Sub ItemsClearedEventHandler(ByVal sender As ModuleConfiguration, ByVal e As EventArgs)
     Public Event ItemsCleared As ItemsClearedEventHandler

#Region "Constructors"
     ''' <summary>
     ''' Creates a new instance of the ModuleConfiguration class
     ''' </summary>
     Public Sub New()
          MyBase.New()
     End Sub
#End Region

#Region "Collection Methods"
     ''' <summary>
     ''' Overrides the GetKeyForItem method
     ''' </summary>
     ''' <param name="item">The item from which the key is to be extracted</param>
     ''' <returns>The key of the specified ModuleConfigurationItem</returns>
     Protected Overrides Function GetKeyForItem(ByVal item As ModuleConfigurationItem) As String
          Return item.Key
     End Function

     ''' <summary>
     ''' Adds an item (ModuleConfigurationItem) to the collection.
     ''' If the collection already contains an item with the same key then it will be overwritten.
     ''' </summary>
     ''' <param name="item">The ModuleConfigurationItem to add.</param>
     ''' <exception cref="ArgumentNullException">Thrown when item equals to nothing.</exception>
     Public Overloads Sub Add(ByVal item As ModuleConfigurationItem)
          If item IsNot Nothing Then
               ' When the key exists with an equal value, nothing changes and no event is raised.
               ' A different value updates the stored item in place through SetValue, and the
               ' incoming item is not stored.
               If MyBase.Contains(item.Key) AndAlso MyBase.Item(item.Key).Value = item.Value Then
                    ' Skip
               Else
                    ' Add item (ModuleConfigurationItem)
                    If MyBase.Contains(item.Key) Then
                         ' Update existing value
                         MyBase.Item(item.Key).SetValue(item.Value)
                         ' The event carries the incoming item, not the instance held by the
                         ' collection.
                         RaiseEvent ItemValueChanged(Me, New ModuleConfigurationItemEventArgs(item))
                    Else
                         ' Only a new key stores the caller's own instance in the collection.
                         MyBase.Add(item)
                         RaiseEvent ItemAdded(Me, New ModuleConfigurationItemEventArgs(item))
                    End If
               End If
          Else
               Throw New ArgumentNullException("Item", "Cannot add a null item to a module configuration.")
          End If
     End Sub
      
     ''' <summary>
     ''' Adds a key to the collection with a value of an empty string.
     ''' </summary>
     ''' <param name="key">The key to add to the collection.</param>
     ''' <exception cref="ArgumentException">The item's key can not be nothing or an empty string.</exception>
     Public Overloads Sub Add(ByVal key As String)
          If String.IsNullOrEmpty(key) Then Throw New ArgumentException("Module configuration key and value can not be nothing or empty strings.", "key")
          ' Add configuration item
          Add(New ModuleConfigurationItem(key))
     End Sub

     ''' <summary>
     ''' Adds a key-value pair to the collection.
     ''' If the collection already contains an item with the same key then it will be overwritten.
     ''' </summary>
     ''' <param name="key">The key to add to the collection.</param>
     ''' <param name="value">The value to add to the collection.</param>
     ''' <exception cref="ArgumentException">The item's key can not be nothing or an empty string.</exception>
     Public Overloads Sub Add(ByVal key As String, ByVal value As String)
          If String.IsNullOrEmpty(key) Then Throw New ArgumentException("Module configuration key and value can not be nothing or empty strings.", "key")
          ' Null is stored as an empty string, which TryGetValue treats as no value.
          If value Is Nothing Then value = String.Empty
          ' Add configuration item
          Add(New ModuleConfigurationItem(key, value))
     End Sub

     ''' <summary>
     ''' Parses the input string and adds the extracted configuration
     ''' item to the collection. If the collection already contains
     ''' an item with the same key then it will be overwritten.
     ''' </summary>
     ''' <param name="item">The string to be parsed and added to the collection.</param>
     Public Overloads Sub ParseAndAdd(ByVal item As String)
          ' Parse the input string to build a configuration item
          Add(ModuleConfiguration.ParseItemFromString(item))
     End Sub

     ''' <summary>
     ''' Removes all items from this collection.
     ''' </summary>
     Public Overloads Sub Clear()
          ' ItemsCleared is raised only when something was removed. No ItemRemoved is raised for
          ' the individual items.
          If MyBase.Count > 0 Then
               MyBase.Clear()
               RaiseEvent ItemsCleared(Me, New EventArgs())
          End If
     End Sub

     ''' <summary>
     ''' Removes the item with the corresponding key from the collection
     ''' </summary>
     ''' <param name="key">The key of the item to be removed</param>
     ''' <returns>True if an item was removed, false otherwise</returns>
     Public Overloads Function Remove(ByVal key As String) As Boolean
          Dim swapItem As ModuleConfigurationItem = Nothing
          ' The base Contains throws ArgumentNullException for a null key.
          If MyBase.Contains(key) Then
               ' The item is captured before removal so the event can report what was removed.
               swapItem = MyBase.Item(key)
               MyBase.Remove(key)
               RaiseEvent ItemRemoved(Me, New ModuleConfigurationItemEventArgs(swapItem))
               Return True
          Else
               Return False
          End If
     End Function

     ''' <summary>
     ''' Determines whether the Module configuration contains an item with the specified key
     ''' </summary>
     ''' <param name="key">The key to locate in the Module configuration.</param>
     ''' <returns>True if the Module configuration contains an item with the key; otherwise, False.</returns>
     Public Overloads Function Contains(ByVal key As String) As Boolean
          Return MyBase.Contains(key)
     End Function

     ''' <summary>
     ''' Determines whether the Module configuration contains an item with the specified key and value
     ''' </summary>
     ''' <param name="key">The key to locate in the Module configuration. The maching is case-sensitive.</param>
     ''' <param name="value">The value to locate in the Module configuration.</param>
     ''' <returns>True if the Module configuration contains an item with the key-value pair; otherwise, False.</returns>
     Public Overloads Function Contains(ByVal key As String, ByVal value As String) As Boolean
          ' AndAlso ensures the item is read only after the key is known to exist.
          Return Contains(key) AndAlso MyBase.Item(key).Value = value
     End Function

     ''' <summary>
     ''' Gets the value associated with the specified key, if exists.
     ''' </summary>
     ''' <param name="key">The key whose value to get.</param>
     ''' <param name="value">[out] When this method returns, the value of the key, if found and not empty; otherwise, unchanged.</param>
     ''' <returns>True if the configuration contains an item with the key and a non-empty value; otherwise, false.</returns>
     Public Function TryGetValue(ByVal key As String, ByRef value As String) As Boolean
          Dim internalvalue As String
          ' The whitespace check also keeps a null key away from the base Contains, which throws
          ' on null.
          If Not String.IsNullOrWhiteSpace(key) AndAlso Contains(key) Then
               internalvalue = MyBase.Item(key).Value
               ' An empty value is reported as not found and leaves value unchanged. Keys added
               ' without a value are therefore invisible to the Try methods.
               If String.IsNullOrEmpty(internalvalue) Then
                    Return False
               Else
                    value = internalvalue
                    Return True
               End If
          Else
               Return False
          End If
     End Function

     ''' <summary>
     ''' Gets the value associated with the specified key, and tries to convert it to Integer, if exists and convertible.
     ''' </summary>
     ''' <param name="key">The key whose value to get.</param>
     ''' <param name="value">[out] When this method returns, the value of the key, if found and convertible; otherwise, unchanged.</param>
     ''' <returns>True if the configuration contains an item with the key and the value is convertible to Integer; otherwise, false.</returns>
     Public Function TryGetIntegerValue(ByVal key As String, ByRef value As Integer) As Boolean
          Dim strValue As String = String.Empty
          Dim intValue As Integer
          ' Integer.TryParse uses the current culture. "42" gives 42, while "4.2" and
          ' "3000000000", which overflows, return False and leave value unchanged.
          If TryGetValue(key, strValue) AndAlso Integer.TryParse(strValue, intValue) Then
               value = intValue
               Return True
          Else
               Return False
          End If
     End Function

     ''' <summary>
     ''' Gets the value associated with the specified key, and tries to convert it to string list (split by semicolon separator), if exists and convertible.
     ''' </summary>
     ''' <param name="key">The key whose value to get.</param>
     ''' <param name="value">[out] When this method returns, the value of the key as a string list, if found; otherwise, unchanged.</param>
     ''' <returns>True if the configuration contains an item with the key and the value is convertible to string list; otherwise, false.</returns>
     Public Function TryGetStringListValue(ByVal key As String, ByRef value As List(Of String)) As Boolean
          Return TryGetStringListValue(key, ";", value)
     End Function

     ''' <summary>
     ''' Gets the value associated with the specified key, and tries to convert it to string list (split by specified separator), if exists and convertible.
     ''' </summary>
     ''' <param name="key">The key whose value to get.</param>
     ''' <param name="separator">The separator to use when splitting the value to string list.</param>
     ''' <param name="value">[out] When this method returns, the value of the key as a string list, if found; otherwise, unchanged.</param>
     ''' <returns>True if the configuration contains an item with the key and the value is convertible to string list; otherwise, false.</returns>
     Public Function TryGetStringListValue(ByVal key As String, ByVal separator As String, ByRef value As List(Of String)) As Boolean
          Dim strValue As String = String.Empty
          Dim strArray() As String
          If TryGetValue(key, strValue) Then
               ' A new list replaces the caller's reference. A list passed in is never modified.
               value = New List(Of String)()
               If strValue.Contains(separator) Then
                    ' CType converts the separator string to a Char array, so every character in
                    ' it splits on its own: with ";," the value "a;b,c" gives "a", "b", "c". Empty
                    ' entries are kept, so "a;;b" gives "a", "", "b". Splitting only happens when
                    ' the whole separator string occurs in the value; otherwise the value becomes
                    ' a single entry.
                    strArray = strValue.Split(CType(separator, Char()))
                    value.AddRange(strArray)
               Else
                    value.Add(strValue)
               End If
               Return True
          Else
               Return False
          End If
     End Function
#End Region

#Region "Parser Methods"
     ''' <summary>
     ''' Creates a new ModuleConfigurationItem by parsing a specified string.
     ''' </summary>
     ''' <param name="item">The string to be parsed.</param>
     ''' <returns>A ModuleConfigurationItem containing the parset data.</returns>
     ''' <remarks>The following string formats can be parsed. 
     ''' <list type="bullet">
     ''' <item><description>key=value</description></item>
     ''' <item><description>key=</description></item>
     ''' <item><description>key</description></item>
     ''' </list></remarks>
     Public Shared Function ParseItemFromString(ByVal item As String) As ModuleConfigurationItem
          If Not String.IsNullOrWhiteSpace(item) Then
               item = item.Trim()
               ' A lone "=" and any line starting with '=' become a key that is the whole trimmed
               ' text, with no value.
               If item = "=" Then
                    Return New ModuleConfigurationItem(item)
               ElseIf item.StartsWith("=") Then
                    Return New ModuleConfigurationItem(item)
               ElseIf item.EndsWith("=") AndAlso Not item.TrimEnd(New Char() {"="c}).Contains("=") Then
                    ' TrimEnd removes every trailing '=', so "a==" gives the key "a".
                    Return New ModuleConfigurationItem(item.TrimEnd(New Char() {"="c}))
               Else
                    If item.Contains("=") Then
                         ' Splits at the first '=', so "a=b=c" gives key "a" and value "b=c". Key
                         ' and value are trimmed, so "a = b" gives "a" and "b".
                         Dim key As String = item.Substring(0, item.IndexOf("="))
                         Dim value As String = item.Substring(item.IndexOf("=") + 1)
                         Return New ModuleConfigurationItem(key.Trim(), value.Trim())
                    Else
                         Return New ModuleConfigurationItem(item)
                    End If
               End If
          Else
               ' Null or whitespace input yields an item with an empty key rather than an
               ' exception.
               Return New ModuleConfigurationItem(String.Empty)
          End If
     End Function
#End Region

#Region "Public Methods"
     ''' <summary>
     ''' Copies all entries from this configuration collection to the collection of the specified target.
     ''' The target collection will be emptied before copying.
    ''' </summary>
     ''' <param name="target">The target module configuration collection where to copy all key-value pairs from this collection.</param>
     ''' <exception cref="ArgumentNullException">Thrown when target equals to nothing.</exception>
     Public Sub Copy(ByVal target As ModuleConfiguration)
          If target Is Nothing Then Throw New ArgumentNullException("target", "Cannot copy module configuration data to a nothing target.")
          ' The target is cleared first, so keys that exist only in the target are lost. Clearing
          ' raises one ItemsCleared, followed by ItemAdded for each copied entry.
          target.Clear()
          For Each item In Me.Items
               ' Add(key, value) builds new items, so the target never shares item instances with
               ' this collection.
               target.Add(item.Key, item.Value)
          Next
     End Sub

     ''' <summary>
     ''' Copies all entries with the specified prefix from this configuration collection to the collection of the specified target.
     ''' The prefix is removed from the keys in the target collection.
     ''' The target collection will be emptied before copying.
     ''' </summary>
     ''' <param name="target">The target module configuration collection where to copy all key-value pairs from this collection.</param>
     ''' <param name="prefix">The prefix string, the items key must start with. If prefix is an empty string or nothing then exception occurs.</param>
     ''' <exception cref="ArgumentNullException">Thrown when target equals to nothing.</exception>
     ''' <exception cref="ArgumentException">Thrown when prefix is an empty string or nothing.</exception>
     Public Sub Copy(ByVal target As ModuleConfiguration, ByVal prefix As String)
          If target Is Nothing Then Throw New ArgumentNullException("target", "Cannot copy module configuration data to a nothing target.")
          If String.IsNullOrEmpty(prefix) Then Throw New ArgumentException("'prefix' cannot be an empty string or nothing.", "prefix")
          target.Clear()
          For Each item In Me.Items
               If item.Key.StartsWith(prefix) Then
                    ' Example: prefix "Export." turns key "Export.Path" into "Path". A key equal
                    ' to the prefix gives an empty key, and Add then throws ArgumentException.
                    target.Add(item.Key.Substring(prefix.Length), item.Value)
               End If
          Next
     End Sub

     ''' <summary>
     ''' Merges the current configuration collection with the values from the specified module configuration collection. 
     ''' Key-value pairs from the other configuration collection will overwrite the existing key-value pairs in this 
     ''' configuration collection.
     ''' </summary>
     ''' <param name="overrideWith">The configuration collection with the key-value pairs to add to or overwrite with the current collection</param>
     ''' <exception cref="ArgumentNullException">Thrown when the specified collection(parameter) equals to nothing</exception>
     Public Sub Override(ByVal overrideWith As ModuleConfiguration)
          If overrideWith Is Nothing Then Throw New ArgumentNullException("OverrideWith", "Can not override a ModuleConfiguration with nothing")
          For Each item In overrideWith.Items
               ' An item whose value is the remove marker deletes that key here instead of being
               ' added. An absent key is ignored.
               If item.Value = ModuleConfiguration.CONFVALUE_REMOVE_KEY Then
                    Me.Remove(item.Key)
               Else
                    ' New keys store the item instance from overrideWith, so both collections then
                    ' hold the same object. Existing keys only receive its value.
                    Me.Add(item)
               End If
          Next
     End Sub

     ''' <summary>
     ''' Creates a read-only wrapper for the current ModuleConfiguration instance.
     ''' </summary>
     ''' <returns>A ReadOnlyModuleConfiguration object that wraps the current ModuleConfiguration.</returns>
     Public Function AsReadOnly() As ReadOnlyModuleConfiguration
          Return New ReadOnlyModuleConfiguration(Me)
     End Function
#End Region

End Class
