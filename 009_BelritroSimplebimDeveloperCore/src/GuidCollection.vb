''' <summary>
''' Enthält eine indizierte Liste von Guids.
''' </summary>
Public NotInheritable Class GuidCollection
    Inherits Collections.ObjectModel.KeyedCollection(Of String, Guid)

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Ermittelt den Guid-Text als Key-Value des Guids.
    ''' </summary>
    ''' <param name="item">Guid.</param>
    ''' <returns>Guid-Text als Key.</returns>
    Protected Overrides Function GetKeyForItem(ByVal item As Guid) As String
        Return item.ToString
    End Function

    ''' <summary>
    ''' Enthält ein Datenelement, das einen angegebenen Schlüssel aufweist?
    ''' </summary>
    ''' <param name="key">Schlüssel, der in der Auflistung gesucht werden soll.</param>
    ''' <returns>true, falls die Auflistung ein Datenelement enthält, das einen Schlüssel 
    ''' mit der angegebenen Wert aufweist, andernfalls false.</returns>
    Public Shadows Function Contains(ByVal key As String) As Boolean
        Return MyBase.Contains(key)
    End Function ' Contains

    ''' <summary>
    ''' Enthält das Datenelement mit der angegebenen GUID?
    ''' </summary>
    ''' <param name="guid">The GUID.</param>
    ''' <returns>true, falls die Auflistung ein Datenelement enthält, das einen Schlüssel 
    ''' mit der angegebenen Wert aufweist, andernfalls false.</returns>
    Public Shadows Function Contains(ByVal guid As Guid) As Boolean
        Return MyBase.Contains(guid.ToString)
    End Function ' Contains

End Class
